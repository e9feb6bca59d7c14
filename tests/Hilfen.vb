<Assembly: CollectionBehavior(DisableTestParallelization:=True)>

''' <summary>
''' Runs an action and closes every message box that it shows, recording each as "caption|text".
''' On Mono a message box is a Form in Application.OpenForms, and a WinForms timer started before
''' the call ticks inside its modal loop.
''' </summary>
Friend Module Hilfen
    Function Abfangen(ByVal aktion As Action) As List(Of String)
        Dim gesehen As New List(Of String)
        Dim uhr As New Timer With {.Interval = 20}
        AddHandler uhr.Tick,
            Sub()
                For Each box In Application.OpenForms.OfType(Of Form).Where(Function(f) f.GetType.Name = "MessageBoxForm" AndAlso f.Visible).ToList
                    gesehen.Add(box.Text & "|" & CStr(box.GetType.GetField("msgbox_text", BindingFlags.Instance Or BindingFlags.NonPublic).GetValue(box)))
                    box.Close()
                Next
            End Sub
        uhr.Start()
        Try
            aktion()
        Finally
            uhr.Dispose()
        End Try
        Return gesehen
    End Function

    ''' <summary>
    ''' Writes the drawing's text as Plan.vsd into a new temp folder and returns its path.
    ''' </summary>
    Function Ablegen(ByVal zeichnung As String) As String
        Dim strOrdner As String = IO.Path.Combine(IO.Path.GetTempPath, IO.Path.GetRandomFileName)
        IO.Directory.CreateDirectory(strOrdner)
        Dim strDatei As String = IO.Path.Combine(strOrdner, "Plan.vsd")
        IO.File.WriteAllText(strDatei, zeichnung)
        Return strDatei
    End Function
End Module
