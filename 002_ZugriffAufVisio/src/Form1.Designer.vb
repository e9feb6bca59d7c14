<Global.Microsoft.VisualBasic.CompilerServices.DesignerGenerated()> _
Partial Class Form1
    Inherits System.Windows.Forms.Form

    'Das Formular überschreibt den Löschvorgang, um die Komponentenliste zu bereinigen.
    <System.Diagnostics.DebuggerNonUserCode()> _
    Protected Overrides Sub Dispose(ByVal disposing As Boolean)
        If disposing AndAlso components IsNot Nothing Then
            components.Dispose()
        End If
        MyBase.Dispose(disposing)
    End Sub

    'Wird vom Windows Form-Designer benötigt.
    Private components As System.ComponentModel.IContainer

    'Hinweis: Die folgende Prozedur ist für den Windows Form-Designer erforderlich.
    'Das Bearbeiten ist mit dem Windows Form-Designer möglich.  
    'Das Bearbeiten mit dem Code-Editor ist nicht möglich.
    <System.Diagnostics.DebuggerStepThrough()> _
    Private Sub InitializeComponent()
        Me.OpenFileDialog1 = New System.Windows.Forms.OpenFileDialog
        Me.butDateiauswahl = New System.Windows.Forms.Button
        Me.butAbbrechen = New System.Windows.Forms.Button
        Me.SuspendLayout()
        '
        'OpenFileDialog1
        '
        Me.OpenFileDialog1.FileName = "OpenFileDialog1"
        '
        'butDateiauswahl
        '
        Me.butDateiauswahl.Location = New System.Drawing.Point(28, 22)
        Me.butDateiauswahl.Name = "butDateiauswahl"
        Me.butDateiauswahl.Size = New System.Drawing.Size(188, 42)
        Me.butDateiauswahl.TabIndex = 0
        Me.butDateiauswahl.Text = "welche Datei?"
        Me.butDateiauswahl.UseVisualStyleBackColor = True
        '
        'butAbbrechen
        '
        Me.butAbbrechen.Location = New System.Drawing.Point(28, 87)
        Me.butAbbrechen.Name = "butAbbrechen"
        Me.butAbbrechen.Size = New System.Drawing.Size(188, 42)
        Me.butAbbrechen.TabIndex = 1
        Me.butAbbrechen.Text = "Abbrechen"
        Me.butAbbrechen.UseVisualStyleBackColor = True
        '
        'Form1
        '
        Me.AcceptButton = Me.butDateiauswahl
        Me.AutoScaleDimensions = New System.Drawing.SizeF(6.0!, 13.0!)
        Me.AutoScaleMode = System.Windows.Forms.AutoScaleMode.Font
        Me.CancelButton = Me.butAbbrechen
        Me.ClientSize = New System.Drawing.Size(264, 183)
        Me.Controls.Add(Me.butAbbrechen)
        Me.Controls.Add(Me.butDateiauswahl)
        Me.Name = "Form1"
        Me.Text = "Visiozugriff"
        Me.ResumeLayout(False)

    End Sub
    Friend WithEvents OpenFileDialog1 As System.Windows.Forms.OpenFileDialog
    Friend WithEvents butDateiauswahl As System.Windows.Forms.Button
    Friend WithEvents butAbbrechen As System.Windows.Forms.Button

End Class
