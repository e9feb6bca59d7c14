''' <summary>
''' Tests an add-in loaded by its ProgId and connected to an Application. Once connected, each
''' drawing opened gets a "MyToolbar" toolbar with one button, and the button's AddOnArgs carry a
''' marker context naming the document. Marker events are then handled or ignored by their SOLUTION
''' and HANDLER fields. Verbinden must run before Documents.Open, and Abfangen wraps each call that
''' may show a message box, recording it as "caption|text".
''' </summary>
Public Class FaciPlanTests
    ''' <summary>
    ''' A root with no Pages still opens as a drawing with no pages, which is all the toolbar and
    ''' marker tests need.
    ''' </summary>
    Private Const strLeer As String = "<VisioDocument/>"

    ''' <summary>
    ''' Loads the add-in as Visio does: by its ProgId, then OnConnection.
    ''' </summary>
    Private Shared Function Verbinden(ByVal vsoApp As Visio.Application) As Visio.Application
        Dim addIn As Extensibility.IDTExtensibility2 = CreateObject("MyVisioAddIn.Connect")
        addIn.OnConnection(vsoApp, Extensibility.ext_ConnectMode.ext_cm_Startup, addIn, Nothing)
        Return vsoApp
    End Function

    Private Shared Function Toolbars(ByVal vsoToolbars As Visio.UIObject) As Visio.Toolbars
        Return vsoToolbars.ToolbarSets.ItemAtID(Visio.VisUIObjSets.visUIObjSetDrawing).Toolbars
    End Function

    Private Shared Function Captions(ByVal vsoToolbars As Visio.UIObject) As IEnumerable(Of String)
        Return Toolbars(vsoToolbars).Select(Function(t) t.Caption)
    End Function

    <Fact>
    Public Sub JedeGeoeffneteZeichnungBekommtIhreSchaltflaeche()
        Dim vsoApp As Visio.Application = Verbinden(New Visio.Application)
        Dim strDatei As String = Ablegen(strLeer)
        Dim vsoDoc As Visio.Document = Nothing

        ' Ablegen always names the file Plan.vsd, so opening shows one box with an empty caption
        ' and that file name.
        Assert.Equal({"|Plan.vsd"}, Abfangen(Sub() vsoDoc = vsoApp.Documents.Open(strDatei)))
        Dim vsoToolbar As Visio.Toolbar = Assert.Single(Toolbars(vsoDoc.CustomToolbars))
        Assert.Equal("MyToolbar", vsoToolbar.Caption)
        Dim vsoButton As Visio.ToolbarItem = Assert.Single(vsoToolbar.ToolbarItems)
        ' The context reads
        ' /SOLUTION=FaciPlan/HANDLER=MenuBar/EVENT=MyButton_Pressed/DOCUMENT=Plan.vsd/, with the
        ' document's file name after DOCUMENT.
        Assert.Equal({"My Button", "Queuemarkerevent", "/SOLUTION=FaciPlan/HANDLER=MenuBar/EVENT=MyButton_Pressed/DOCUMENT=Plan.vsd/"},
                     {vsoButton.Caption, vsoButton.AddOnName, vsoButton.AddOnArgs})

        ' The application's own toolbars are cloned and stay as they were.
        Dim vsoAnwendung As New Visio.UIObject
        ' A new UIObject already holds the drawing set, so Toolbars can add to it at once.
        Toolbars(vsoAnwendung).Add().Caption = "Anwendung"
        vsoApp.CustomToolbars = vsoAnwendung
        Abfangen(Sub() vsoDoc = vsoApp.Documents.Open(strDatei))
        Assert.Equal({"Anwendung", "MyToolbar"}, Captions(vsoDoc.CustomToolbars))
        ' The application's UIObject keeps only its own toolbar, so the document gets a copy.
        Assert.Equal({"Anwendung"}, Captions(vsoAnwendung))

        ' A document with toolbars of its own gets the button in those.
        Dim vsoEigene As New Visio.UIObject
        Toolbars(vsoEigene).Add().Caption = "Eigene"
        vsoApp = New Visio.Application
        ' This handler is attached before Verbinden, so it runs first and sets the document's
        ' toolbars before the add-in's handler adds the button to them.
        AddHandler vsoApp.DocumentOpened, Sub(doc) doc.SetCustomToolbars(vsoEigene)
        Verbinden(vsoApp)
        Abfangen(Sub() vsoDoc = vsoApp.Documents.Open(strDatei))
        Assert.Same(vsoEigene, vsoDoc.CustomToolbars)
        Assert.Equal({"Eigene", "MyToolbar"}, Captions(vsoEigene))
    End Sub

    <Fact>
    Public Sub MarkerEreignisseWerdenNachIhremHandlerBehandelt()
        Dim vsoApp As Visio.Application = Verbinden(New Visio.Application)
        Dim vsoDoc As Visio.Document = Nothing
        Abfangen(Sub() vsoDoc = vsoApp.Documents.Open(Ablegen(strLeer)))

        Assert.Equal({"FaciPlan Professional|Queuemarker-Event: DblClick" & vbCrLf & "Ausgelöst von : Sheet.1"},
                     Abfangen(Sub() vsoApp.QueueMarkerEvent("/SOLUTION=FaciPlan/HANDLER=Shape/EVENT=DblClick/SHAPE=Sheet.1/")))
        Dim strButton As String = Toolbars(vsoDoc.CustomToolbars)(0).ToolbarItems(0).AddOnArgs
        ' The toolbar button's context has HANDLER=MenuBar, and queuing it shows no box.
        Assert.Empty(Abfangen(Sub() vsoApp.QueueMarkerEvent(strButton)))
        ' A context for another SOLUTION is ignored.
        Assert.Empty(Abfangen(Sub() vsoApp.QueueMarkerEvent("/SOLUTION=Andere/HANDLER=Shape/EVENT=DblClick/SHAPE=Sheet.1/")))
        ' A shape context with no EVENT or SHAPE field still shows one box, so only the caption is
        ' checked.
        Assert.StartsWith("FaciPlan Professional|", Assert.Single(Abfangen(Sub() vsoApp.QueueMarkerEvent("/SOLUTION=FaciPlan/HANDLER=Shape"))))
    End Sub
End Class
