<Assembly: CollectionBehavior(DisableTestParallelization:=True)>

''' <summary>
''' Runs an action and closes every message box that it shows, recording each as "caption|text".
''' On Mono a message box is a Form in Application.OpenForms, and a WinForms timer started before
''' the call ticks inside its modal loop.
''' </summary>
Friend Module Meldungen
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
End Module
