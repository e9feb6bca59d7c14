' Hooks a COM add-in into Visio. On connection it stores the application and registers an
' EventSink for application marker events, and for each opened document it adds a toolbar button
' through Toolbar. The button runs Visio's QueueMarkerEvent add-on with a slash-delimited context
' string built by GetAction, so a click returns as a marker event whose context EventSink splits
' into its SOLUTION, HANDLER and EVENT fields. The advise in vsoEvent and the WithEvents
' application reference are released in OnDisconnection. Caught errors are shown in message boxes
' rather than rethrown.
Imports Microsoft.Office
Imports Extensibility
Imports System.Runtime.InteropServices
Imports System.Windows.Forms
Imports Microsoft.Office.Interop

''' <summary>
''' Registered for COM under this GUID and ProgID so Visio can load it as an add-in, calling
''' OnConnection first and OnDisconnection last.
''' </summary>
<GuidAttribute("30860F97-9EEF-491F-9762-CF562CC5C5C9"), ProgIdAttribute("MyVisioAddIn.Connect")> _
Public Class Connect
    Implements Extensibility.IDTExtensibility2

    ''' <summary>
    ''' WithEvents lets DocumentOpened be handled below, and setting the field to Nothing also
    ''' unhooks that handler.
    ''' </summary>
    Private WithEvents visioApplication As Visio.Application = Nothing
    Private addInInstance As Object
    ' The marker event advise, deleted again in OnDisconnection.
    Private vsoEvent As Visio.Event = Nothing

#Region "IDTExtensibility2 Members"
    Public Sub OnBeginShutdown(ByRef custom As System.Array) Implements Extensibility.IDTExtensibility2.OnBeginShutdown

    End Sub

    Public Sub OnAddInsUpdate(ByRef custom As System.Array) Implements Extensibility.IDTExtensibility2.OnAddInsUpdate

    End Sub

    Public Sub OnStartupComplete(ByRef custom As System.Array) Implements Extensibility.IDTExtensibility2.OnStartupComplete

    End Sub

    ''' <summary>
    ''' Deletes the marker advise before dropping the application so Visio stops calling the sink.
    ''' The null check covers a connection where no advise was made.
    ''' </summary>
    Public Sub OnDisconnection(ByVal RemoveMode As Extensibility.ext_DisconnectMode, ByRef custom As System.Array) Implements Extensibility.IDTExtensibility2.OnDisconnection
        If Not Me.vsoEvent Is Nothing Then
            Me.vsoEvent.Delete()
            Me.vsoEvent = Nothing
        End If
        Me.visioApplication = Nothing
    End Sub

    ''' <summary>
    ''' Nothing is registered when application is Nothing. Otherwise the host is cast to
    ''' Visio.Application and the sink is advised for application-level marker events.
    ''' </summary>
    Public Sub OnConnection(ByVal application As Object, ByVal connectMode As Extensibility.ext_ConnectMode, ByVal addInInst As Object, ByRef custom As System.Array) Implements Extensibility.IDTExtensibility2.OnConnection
        Dim eventSink As EventSink = Nothing
        Dim vsoEvents As Visio.EventList = Nothing
        Try
            If Not application Is Nothing Then
                ' visioApplication has not yet been set for this connection at this point, so the
                ' sink starts without an application and takes it from the subject object of each
                ' marker event instead.
                eventSink = New EventSink(Me.visioApplication)
                Me.visioApplication = CType(application, Visio.Application)
                Me.addInInstance = addInInst
                vsoEvents = Me.visioApplication.EventList
                ' The code is the sum visEvtApp + visEvtMarker, the same value VisEventProc
                ' compares against, and CShort narrows it to AddAdvise's Short parameter.
                vsoEvent = vsoEvents.AddAdvise(CShort(Visio.VisEventCodes.visEvtApp + Visio.VisEventCodes.visEvtMarker), eventSink, "", "")
            End If
        Catch ex As Exception
            MessageBox.Show(ex.Message, "FaciPlan Professional", MessageBoxButtons.OK, MessageBoxIcon.Exclamation)
        End Try
    End Sub

#End Region

    ''' <summary>
    ''' Builds a fresh Toolbar helper for each opened document and adds the button to that document,
    ''' after showing the document's name.
    ''' </summary>
    Private Sub visioApplication_DocumentOpened(ByVal doc As Microsoft.Office.Interop.Visio.Document) Handles visioApplication.DocumentOpened
        Dim toolbar As Toolbar = Nothing
        Try
            If Not Me.visioApplication Is Nothing Then
                toolbar = New Toolbar(Me.visioApplication)
                If Not doc Is Nothing Then
                    MessageBox.Show(doc.Name.ToString)
                    toolbar.CreateToolbar(doc)
                End If
            End If
        Catch ex As Exception
            MessageBox.Show(ex.Message, "FaciPlan Professional", MessageBoxButtons.OK, MessageBoxIcon.Exclamation)
        End Try
    End Sub

End Class

''' <summary>
''' Receives the marker events advised in Connect.OnConnection and dispatches their context strings
''' by handler type.
''' </summary>
Public Class EventSink
    Implements Visio.IVisEventProc

    Private visioApplication As Visio.Application = Nothing

    Public Sub New(ByVal application As Visio.Application)
        Try
            If Not application Is Nothing Then
                Me.visioApplication = application
            End If
        Catch ex As Exception
            MessageBox.Show(ex.Message, "FaciPlan Professional", MessageBoxButtons.OK, MessageBoxIcon.Exclamation)
        End Try
    End Sub

    ''' <summary>
    ''' Visio calls this for each advised event. Only the app marker code is acted on, and the
    ''' return value is always Nothing. Only COMException is caught here, because EventHandler
    ''' catches its own exceptions.
    ''' </summary>
    Public Function VisEventProc(ByVal nEventCode As Short, ByVal pSourceObj As Object, ByVal nEventID As Integer, ByVal nEventSeqNum As Integer, ByVal pSubjectObj As Object, ByVal vMoreInfo As Object) As Object Implements Visio.IVisEventProc.VisEventProc
        Dim sContext As String
        Dim oReturnValue As Object = Nothing
        Try
            Select Case nEventCode
                Case Visio.VisEventCodes.visEvtApp + Visio.VisEventCodes.visEvtMarker
                    Me.visioApplication = CType(pSubjectObj, Visio.Application)
                    If Not Me.visioApplication Is Nothing Then
                        ' EventInfo(0) gives the context string of the marker event being handled,
                        ' which is the AddOnArgs text a button queued.
                        sContext = Me.visioApplication.EventInfo(0)
                        If sContext.ToString <> vbNullString Then
                            EventHandler(sContext)
                        End If
                    End If
            End Select
        Catch com As COMException
            MessageBox.Show(com.Message, "FaciPlan Professional", MessageBoxButtons.OK, MessageBoxIcon.Exclamation)
        End Try
        Return oReturnValue
    End Function

    ''' <summary>
    ''' Parses a context such as
    ''' /SOLUTION=FaciPlan/HANDLER=MenuBar/EVENT=MyButton_Pressed/DOCUMENT=Drawing1/ by finding a
    ''' key, taking the text after it, then cutting at the next slash, so every field value must be
    ''' followed by a slash.
    ''' </summary>
    Private Sub EventHandler(ByVal sContext As String)
        Dim sEvent As String
        Dim sHandler As String
        Dim sShape As String
        Dim sDocument As String
        Try
            If InStr(1, sContext, "/SOLUTION=FaciPlan") > 0 Then
                ' Example: Mid from just after /HANDLER= gives MenuBar/EVENT=MyButton_Pressed/...,
                ' and the next line keeps the part before the first slash, MenuBar. A value with
                ' no trailing slash makes InStr return 0 and Mid get length -1, which throws and
                ' lands in the Catch.
                sHandler = Mid$(sContext, InStr(1, sContext, "/HANDLER=") + Len("/HANDLER="))
                sHandler = Mid$(sHandler, 1, InStr(1, sHandler, "/") - 1)
                ' Only the Shape case shows anything. The MenuBar and ToolBar cases read the event
                ' name and the active document's name into locals, and other handler names are
                ' ignored.
                Select Case sHandler
                    Case "Shape"
                        sEvent = Mid$(sContext, InStr(1, sContext, "/EVENT=") + Len("/EVENT="))
                        sEvent = Mid$(sEvent, 1, InStr(1, sEvent, "/") - 1)
                        ' Shape contexts must carry a /SHAPE= field, and GetAction does not write
                        ' one.
                        sShape = Mid$(sContext, InStr(1, sContext, "/SHAPE=") + Len("/SHAPE="))
                        sShape = Mid$(sShape, 1, InStr(1, sShape, "/") - 1)
                        MessageBox.Show("Queuemarker-Event: " + sEvent + vbNewLine + "Ausgelöst von : " + sShape, "FaciPlan Professional", MessageBoxButtons.OK)
                    Case "MenuBar"
                        sEvent = Mid$(sContext, InStr(1, sContext, "/EVENT=") + Len("/EVENT="))
                        sEvent = Mid$(sEvent, 1, InStr(1, sEvent, "/") - 1)
                        sDocument = Me.visioApplication.ActiveDocument.Name
                        sShape = Nothing
                    Case "ToolBar"
                        sEvent = Mid$(sContext, InStr(1, sContext, "/EVENT=") + Len("/EVENT="))
                        sEvent = Mid$(sEvent, 1, InStr(1, sEvent, "/") - 1)
                        sDocument = Me.visioApplication.ActiveDocument.Name
                        sShape = Nothing
                End Select
            End If
        Catch ex As Exception
            MessageBox.Show(ex.Message, "FaciPlan Professional", MessageBoxButtons.OK, MessageBoxIcon.Exclamation)
        End Try
    End Sub

End Class

''' <summary>
''' Adds a text button to a document's toolbar set that raises a FaciPlan marker event when clicked.
''' </summary>
Public Class Toolbar
    Private visioApplication As Visio.Application = Nothing
    Public Sub New(ByVal application As Visio.Application)
        Try
            If Not application Is Nothing Then
                Me.visioApplication = application
            End If
        Catch ex As Exception
            MessageBox.Show(ex.Message, "FaciPlan Professional", MessageBoxButtons.OK, MessageBoxIcon.Exclamation)
        End Try
    End Sub

    ''' <summary>
    ''' The toolbar set to edit is chosen from the active document and the application, but the
    ''' result is attached to visioDocument, which need not be the active document.
    ''' </summary>
    Public Sub CreateToolbar(ByVal visioDocument As Visio.Document)
        Dim vsoToolbar As Visio.UIObject = Nothing
        Dim vsoToolbarSet As Visio.ToolbarSet = Nothing
        Dim vsoToolbarItems As Visio.ToolbarItems = Nothing
        Dim vsoToolbarItem As Visio.ToolbarItem = Nothing
        Try
            ' Da noch nichts anderes geladen ist, soll der Button nuir im aktuellen Dokument auftauchen
            If Me.visioApplication.ActiveDocument.CustomToolbars Is Nothing Then
                ' Wenn auch kein dokumentspezifischer Toolbar geladen ist, muß die Toolbar vom Standard-Set geklont werden
                If Me.visioApplication.CustomToolbars Is Nothing Then
                    vsoToolbar = Me.visioApplication.BuiltInToolbars(Visio.VisBuiltInToolbars.visToolBarMSOffice)
                Else
                    ' Wenn ein anwendungsspezifischer Toolbarset geladen ist, kann der verwendet werden
                    vsoToolbar = Me.visioApplication.CustomToolbars.Clone
                End If
            Else
                vsoToolbar = Me.visioApplication.ActiveDocument.CustomToolbars
            End If
            ' Das Eigenschaften-Set "vsoToolbarSet" entspricht sowohl dem Dokumentent/Anwendungs-Set
            ' als auch dem neuen Toolbar-Set bei Clone (vsoToolarSet(1) ist immer das Standard-Set)
            vsoToolbarSet = vsoToolbar.ToolbarSets.ItemAtID(Visio.VisUIObjSets.visUIObjSetDrawing)

            ' Add a new toolbar to the toolbar set.
            vsoToolbarSet.Toolbars.Add().Caption = "MyToolbar"

            ' Get a reference to the toolbar items collection.
            vsoToolbarItems = vsoToolbarSet.Toolbars(vsoToolbarSet.Toolbars.Count - 1).ToolbarItems

            ' Add a toolbar item. Subsequent toolbar items will follow in 
            ' sequence.
            vsoToolbarItem = vsoToolbarItems.AddAt(vsoToolbarItems.Count)

            ' Specify a control type (button).
            vsoToolbarItem.CntrlType = 2

            ' Specify a button style (text).
            vsoToolbarItem.Style = 2

            ' Specify not to begin a button group.
            vsoToolbarItem.BeginGroup = False

            ' Specify a button caption.
            vsoToolbarItem.Caption = "My Button"

            'Intial Loading of MySolution (Add-on) and specify the initial function.
            'Parameter 1 is sArgument   -> handed in Parameter, this information will be returned. What type of argument? Like the handed in parameter comment
            'Parameter 2 is sDocument   -> Is this information Document specific or not? on whicht document?

            vsoToolbarItem.AddOnName = "Queuemarkerevent"
            ' Visio's QueueMarkerEvent add-on queues a marker event with AddOnArgs as its context,
            ' which reaches EventSink.VisEventProc. Here that context carries HANDLER=MenuBar,
            ' EVENT=MyButton_Pressed and the active document's name.
            vsoToolbarItem.AddOnArgs = GetAction("MyButton_Pressed", Me.visioApplication.ActiveDocument.Name)

            ' Update the toolbar set. 
            If Not vsoToolbar Is Nothing Then
                ' Attaching the edited UIObject to the document keeps the button specific to that
                ' document.
                visioDocument.SetCustomToolbars(vsoToolbar)
                ' UpdateUI refreshes the displayed toolbars so the new button appears.
                vsoToolbar.UpdateUI()
            End If
        Catch ex As Exception
            MessageBox.Show(ex.Message, "FaciPlan Professional", MessageBoxButtons.OK, MessageBoxIcon.Exclamation)
        End Try
    End Sub

    ''' <summary>
    ''' Builds the slash-separated marker context that EventHandler parses, with the handler fixed
    ''' to MenuBar. Example: GetAction("MyButton_Pressed", "Drawing1") returns
    ''' /SOLUTION=FaciPlan/HANDLER=MenuBar/EVENT=MyButton_Pressed/DOCUMENT=Drawing1/. A slash inside
    ''' sArgument or sDocument would end that value early when parsed.
    ''' </summary>
    Public Function GetAction(ByVal sArgument As String, ByVal sDocument As String) As String
        Dim sApplicationName As String = "FaciPlan"
        Dim sFieldSeparator As String = "/"

        Dim sSolution As String = "SOLUTION="
        Dim sHandler As String = "HANDLER="
        Dim sEvent As String = "EVENT="
        Dim sDocumentID As String = "DOCUMENT="

        Dim sEventType As String = "MenuBar"

        ' Each field ends with the separator, which EventHandler relies on to find where a value
        ' stops.
        Return sFieldSeparator + sSolution + sApplicationName + sFieldSeparator + sHandler + sEventType + sFieldSeparator + sEvent + sArgument + sFieldSeparator + sDocumentID + sDocument + sFieldSeparator
    End Function
End Class
