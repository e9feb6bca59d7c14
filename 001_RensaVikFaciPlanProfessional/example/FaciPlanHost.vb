''' <summary>
''' Does Visio's part for the add-in FaciPlan Professional and no more: creates the add-in by its
''' ProgId and connects it, opens the drawing, lists the document's toolbars, presses the add-in's
''' button and queues each further argument as a marker event.
''' Usage: FaciPlanHost DRAWING [CONTEXT ...]
''' </summary>
Module FaciPlanHost
    Sub Main(ByVal args As String())
        Dim vsoApp As New Visio.Application
        Dim addIn As Extensibility.IDTExtensibility2 = CreateObject("MyVisioAddIn.Connect")
        addIn.OnConnection(vsoApp, Extensibility.ext_ConnectMode.ext_cm_Startup, addIn, Nothing)

        Dim vsoDoc As Visio.Document = vsoApp.Documents.Open(args(0))
        Dim vsoButton As Visio.ToolbarItem = Nothing
        For Each vsoToolbar In vsoDoc.CustomToolbars.ToolbarSets.ItemAtID(Visio.VisUIObjSets.visUIObjSetDrawing).Toolbars
            Console.WriteLine(vsoToolbar.Caption)
            For Each vsoItem In vsoToolbar.ToolbarItems
                Console.WriteLine("  " & vsoItem.Caption & ": " & vsoItem.AddOnName & " " & vsoItem.AddOnArgs)
                If vsoItem.AddOnName = "Queuemarkerevent" Then vsoButton = vsoItem
            Next
        Next

        If vsoButton IsNot Nothing Then vsoApp.QueueMarkerEvent(vsoButton.AddOnArgs)
        For Each sContext In args.Skip(1)
            vsoApp.QueueMarkerEvent(sContext)
        Next
    End Sub
End Module
