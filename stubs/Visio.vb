' Stand-in for Microsoft Visio, the host program of both parts, which is not rebuilt here. It holds
' only the members that the two parts call. Documents.Open reads a drawing in Visio's XML drawing
' layout (VisioDocument / Pages / Page / Shapes / Shape, whatever the file's extension); the Prop
' rows of a shape form its custom-property section 243, cell 0 the row's Value, cell 2 its Label.
' QueueMarkerEvent delivers a marker event at once to every sink advised for it; toolbars are
' kept as objects, with no user interface to show them.
Namespace Microsoft.Office.Interop.Visio

    <System.Runtime.InteropServices.ProgId("Visio.Application")>
    Public Class Application
        Public Event DocumentOpened(ByVal doc As Document)

        Public Property Visible As Boolean = True
        Public ReadOnly Property Documents As New Documents(Me)
        Public Property ActiveDocument As Document
        Public ReadOnly Property EventList As New EventList
        Public Property CustomToolbars As UIObject

        Private sEventInfo As String
        Private nEventSeqNum As Integer

        ''' <summary>
        ''' The context string of the marker event being delivered.
        ''' </summary>
        Public ReadOnly Property EventInfo(ByVal index As Short) As String
            Get
                Return sEventInfo
            End Get
        End Property

        Public Function BuiltInToolbars(ByVal toolbars As VisBuiltInToolbars) As UIObject
            Return New UIObject
        End Function

        ''' <summary>
        ''' What a shape's QUEUEMARKEREVENT formula or a toolbar button with AddOnName
        ''' "Queuemarkerevent" does: every sink advised for marker events gets the context.
        ''' </summary>
        Public Sub QueueMarkerEvent(ByVal context As String)
            Dim nEventCode As Short = VisEventCodes.visEvtApp + VisEventCodes.visEvtMarker
            nEventSeqNum += 1
            sEventInfo = context
            For Each vsoEvent In EventList.Where(Function(e) e.EventCode = nEventCode).ToList
                CType(vsoEvent.Sink, IVisEventProc).VisEventProc(nEventCode, Me, vsoEvent.ID, nEventSeqNum, Me, Nothing)
            Next
            sEventInfo = Nothing
        End Sub

        Friend Sub Opened(ByVal doc As Document)
            ActiveDocument = doc
            RaiseEvent DocumentOpened(doc)
        End Sub

        ''' <summary>
        ''' Nothing to end: the stand-in runs inside the caller's process.
        ''' </summary>
        Public Sub Quit()
        End Sub
    End Class

    Public Class Documents
        Private ReadOnly vsoApp As Application

        Friend Sub New(ByVal application As Application)
            vsoApp = application
        End Sub

        ''' <summary>
        ''' Reads the drawing; a file that is not one throws, as Visio does.
        ''' </summary>
        Public Function Open(ByVal fileName As String) As Document
            Dim xRoot As XElement = XDocument.Load(fileName).Root
            If xRoot.Name.LocalName <> "VisioDocument" Then
                Throw New IO.InvalidDataException(fileName & " ist keine Visio-Zeichnung.")
            End If
            Dim ns As XNamespace = xRoot.Name.Namespace
            Dim vsoDoc As New Document With {.Name = IO.Path.GetFileName(fileName)}
            For Each xPage In xRoot.Elements(ns + "Pages").Elements(ns + "Page")
                Dim vsoPage As New Page
                For Each xShape In xPage.Elements(ns + "Shapes").Elements(ns + "Shape")
                    Dim vsoShape As New Shape
                    Dim vsoSection As New Section
                    For Each xProp In xShape.Elements(ns + "Prop")
                        Dim vsoRow As New Row
                        For Each sCell In {"Value", "Prompt", "Label"}
                            vsoRow.Add(New Cell With {.Formula = If(CStr(xProp.Element(ns + sCell)), "")})
                        Next
                        vsoSection.Add(vsoRow)
                    Next
                    If vsoSection.Count > 0 Then vsoShape.Sections.Add(visSectionProp, vsoSection)
                    vsoPage.Shapes.Add(vsoShape)
                Next
                vsoDoc.Pages.Add(vsoPage)
            Next
            vsoApp.Opened(vsoDoc)
            Return vsoDoc
        End Function

        Private Const visSectionProp As Short = 243
    End Class

    Public Class Document
        Public Property Name As String
        Public ReadOnly Property Pages As New List(Of Page)
        Public Property CustomToolbars As UIObject

        Public Sub SetCustomToolbars(ByVal uiObject As UIObject)
            CustomToolbars = uiObject
        End Sub

        Public Sub Close()
        End Sub
    End Class

    Public Class Page
        Public ReadOnly Property Shapes As New List(Of Shape)
    End Class

    Public Class Shape
        Friend ReadOnly Sections As New Dictionary(Of Short, Section)

        Public Function SectionExists(ByVal section As Short, ByVal existsLocally As Short) As Boolean
            Return Sections.ContainsKey(section)
        End Function

        Public Function RowCount(ByVal section As Short) As Short
            Return CShort(Sections(section).Count)
        End Function

        Public Function Section(ByVal index As Short) As Section
            Return Sections(index)
        End Function
    End Class

    Public Class Section
        Inherits List(Of Row)

        Public Function Row(ByVal index As Short) As Row
            Return Me(index)
        End Function
    End Class

    Public Class Row
        Inherits List(Of Cell)

        Public Function Cell(ByVal index As Short) As Cell
            Return Me(index)
        End Function
    End Class

    Public Class Cell
        Public Property Formula As String
    End Class

    Public Enum VisEventCodes
        visEvtMarker = &H1
        visEvtApp = &H1000
    End Enum

    Public Enum VisBuiltInToolbars
        visToolBarMSOffice = 0
    End Enum

    Public Enum VisUIObjSets
        visUIObjSetDrawing = 2
    End Enum

    Public Interface IVisEventProc
        Function VisEventProc(ByVal nEventCode As Short, ByVal pSourceObj As Object, ByVal nEventID As Integer, ByVal nEventSeqNum As Integer, ByVal pSubjectObj As Object, ByVal vMoreInfo As Object) As Object
    End Interface

    Public Class EventList
        Inherits List(Of [Event])

        ''' <summary>
        ''' Keeps the sink for the event code; its VisEventProc gets every such event.
        ''' </summary>
        Public Function AddAdvise(ByVal eventCode As Short, ByVal sink As Object, ByVal iid As String, ByVal targetArgs As String) As [Event]
            Dim vsoEvent As New [Event] With {.EventCode = eventCode, .Sink = sink, .ID = Count + 1, .List = Me}
            Add(vsoEvent)
            Return vsoEvent
        End Function
    End Class

    Public Class [Event]
        Friend EventCode As Short
        Friend Sink As Object
        Friend ID As Integer
        Friend List As EventList

        ''' <summary>
        ''' Ends the advise: the sink gets no further events.
        ''' </summary>
        Public Sub Delete()
            List.Remove(Me)
        End Sub
    End Class

    ''' <summary>
    ''' Toolbar sets by their ID; a new one holds the drawing set, with no toolbars yet.
    ''' </summary>
    Public Class UIObject
        Public ReadOnly Property ToolbarSets As New ToolbarSets

        Public Sub New()
            ToolbarSets.Add(VisUIObjSets.visUIObjSetDrawing, New ToolbarSet)
        End Sub

        Public Function Clone() As UIObject
            Dim vsoClone As New UIObject
            For Each vsoSet In ToolbarSets
                Dim vsoSetClone As New ToolbarSet
                For Each vsoToolbar In vsoSet.Value.Toolbars
                    Dim vsoToolbarClone As Toolbar = vsoSetClone.Toolbars.Add()
                    vsoToolbarClone.Caption = vsoToolbar.Caption
                    vsoToolbarClone.ToolbarItems.AddRange(vsoToolbar.ToolbarItems.Select(Function(i) i.Clone))
                Next
                vsoClone.ToolbarSets(vsoSet.Key) = vsoSetClone
            Next
            Return vsoClone
        End Function

        ''' <summary>
        ''' Nothing to redraw: the stand-in has no user interface.
        ''' </summary>
        Public Sub UpdateUI()
        End Sub
    End Class

    Public Class ToolbarSets
        Inherits Dictionary(Of Integer, ToolbarSet)

        Public Function ItemAtID(ByVal id As Integer) As ToolbarSet
            Return Me(id)
        End Function
    End Class

    Public Class ToolbarSet
        Public ReadOnly Property Toolbars As New Toolbars
    End Class

    Public Class Toolbars
        Inherits List(Of Toolbar)

        Public Overloads Function Add() As Toolbar
            Dim vsoToolbar As New Toolbar
            Add(vsoToolbar)
            Return vsoToolbar
        End Function
    End Class

    Public Class Toolbar
        Public Property Caption As String
        Public ReadOnly Property ToolbarItems As New ToolbarItems
    End Class

    Public Class ToolbarItems
        Inherits List(Of ToolbarItem)

        Public Function AddAt(ByVal index As Integer) As ToolbarItem
            Dim vsoItem As New ToolbarItem
            Insert(index, vsoItem)
            Return vsoItem
        End Function
    End Class

    Public Class ToolbarItem
        Public Property CntrlType As Integer
        Public Property Style As Integer
        Public Property BeginGroup As Boolean
        Public Property Caption As String
        Public Property AddOnName As String
        Public Property AddOnArgs As String

        Friend Function Clone() As ToolbarItem
            Return CType(MemberwiseClone(), ToolbarItem)
        End Function
    End Class

End Namespace
