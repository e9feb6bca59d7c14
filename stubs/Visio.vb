' Stand-in for Microsoft Visio, the host program of both parts, which is not rebuilt here. It holds
' only the members that the two parts call. Documents.Open reads a drawing in Visio's XML drawing
' layout (VisioDocument / Pages / Page / Shapes / Shape, whatever the file's extension); the Prop
' rows of a shape form its custom-property section 243, cell 0 the row's Value, cell 2 its Label.
Namespace Microsoft.Office.Interop.Visio

    <System.Runtime.InteropServices.ProgId("Visio.Application")>
    Public Class Application
        Public Property Visible As Boolean = True
        Public ReadOnly Property Documents As New Documents(Me)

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
            Return vsoDoc
        End Function

        Private Const visSectionProp As Short = 243
    End Class

    Public Class Document
        Public Property Name As String
        Public ReadOnly Property Pages As New List(Of Page)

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

End Namespace
