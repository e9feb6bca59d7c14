''' <summary>
''' Lets the user pick a Visio drawing and exports the rows of section 243 from every shape on every
''' page to a text file named VisioExport.txt in the drawing's folder. The select button shows an
''' open-file dialog and passes the confirmed path to VisioInfosLesen. That method checks the file
''' exists, starts a hidden Visio instance through late-bound COM, walks pages, shapes and rows,
''' writes one line per row, then closes the document and quits Visio. Errors are reported in a
''' message box, and the cancel button closes the form.
''' </summary>
Public Class Form1

    Private Sub butDateiauswahl_Click(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles butDateiauswahl.Click
        With OpenFileDialog1
            ' Filter index 1 selects the first pair, so only .vsd files show by default; the
            ' pattern *.vs? covers .vsd, .vst and .vss.
            .Filter = "Visio-Zeichnungen (*.vsd)|*.vsd|Alle Visio-Dateien " _
                    & "(*.vsd, *.vst, *.vss)|*.vs?|Alle Dateien (*.*)|*.*"
            .FilterIndex = 1
            .FileName = ""
            .InitialDirectory = IO.Directory.GetCurrentDirectory
            .Title = "Bitte wählen Sie eine Datei aus!"

            ' Only a confirmed selection starts the export; cancelling writes nothing.
            If .ShowDialog = DialogResult.OK Then
                Dim strDateiname As String
                strDateiname = .FileName
                VisioInfosLesen(strDateiname)
            End If
        End With
    End Sub


    Private Sub VisioInfosLesen(ByVal Dateiname As String)
        Dim oStrSchreiber As IO.StreamWriter
        ' The Visio objects are declared as Object, so their members are resolved at run time.
        Dim vsoApp As Object
        Dim vsoDoc As Object
        Dim vsoSeite As Object
        Dim vsoForm As Object

        Try
            ' Datei muss existieren
            If Not IO.File.Exists(Dateiname) Then
                MessageBox.Show("Der Dateiname ist falsch" & Environment.NewLine & _
                                "Oder der Pfad ungültig.")
                Exit Sub
            End If

            ' Folder part up to the last directory separator, e.g. "C:\Pläne\a.vsd" gives "C:\Pläne";
            ' VisioExport.txt there is overwritten on every run.
            Dim strOrdnerpfad As String = Dateiname.Substring(0, _
                                            Dateiname.LastIndexOf(IO.Path.DirectorySeparatorChar))
            ' Und hier legen wir eine Datei an.
            ' die Klasse StreamWriter kann automatisch löschen,
            ' wenn sie schon vorhanden ist.
            oStrSchreiber = New IO.StreamWriter(strOrdnerpfad & _
                                                "\VisioExport.txt")

            ' Visio-Anwendungsinstanz erstellen
            vsoApp = CreateObject("Visio.Application")
            vsoApp.Visible = False ' Sichtbarkeit

            With vsoApp
                ' Visiodokument öffnen
                vsoDoc = .Documents.Open(Dateiname)

                ' Stays False if no shape on any page has section 243, which triggers the fallback
                ' text below.
                Dim bolTypeGefunden As Boolean = False
                ' Zeile, in der wir gerade sind
                Dim intAktuelleZeile As Integer

                For Each vsoSeite In vsoDoc.Pages
                    For Each vsoForm In vsoSeite.Shapes

                        If vsoForm.SectionExists(243, 0) = True Then
                            ' Rows are zero-based, so a shape with 3 rows gives indices 0, 1 and
                            ' 2.
                            For intAktuelleZeile = 0 To vsoForm.RowCount(243) - 1

                                ' Each output line is the formula of cell 2, a colon, then the
                                ' formula of cell 0 of the same row.
                                oStrSchreiber.WriteLine _
                                    (vsoForm.Section(243).Row _
                                    (intAktuelleZeile).Cell(2).Formula & ": " _
                                    & vsoForm.Section(243).Row _
                                    (intAktuelleZeile).Cell(0).Formula)
                                bolTypeGefunden = True

                            Next
                        End If
                    Next
                Next

                If bolTypeGefunden = False Then
                    oStrSchreiber.Write("Es wurden keine benutzerdefinierten " & _
                                         "Eigenschaften gefunden.")
                End If
                ' Close flushes the buffered text to the file.
                oStrSchreiber.Close()


                ' Zum Abschluss das Visiodokument schließen und Visio beenden.
                vsoDoc.Close()
                vsoApp.Quit()
                MessageBox.Show("Der Datenexport verlief erfolgreich.")

            End With

        Catch ex As Exception
            MessageBox.Show("es trat ein Fehler auf:" & vbCr & ex.Message)
        Finally
            ' Clearing the references runs on success and failure alike.
            oStrSchreiber = Nothing
            vsoForm = Nothing
            vsoSeite = Nothing
            vsoDoc = Nothing
            vsoApp = Nothing
        End Try

    End Sub

    Private Sub butAbbrechen_Click(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles butAbbrechen.Click
        Me.Close()
    End Sub

End Class
