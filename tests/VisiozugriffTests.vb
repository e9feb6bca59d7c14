Imports ZugriffAufVisio

''' <summary>
''' Tests Form1's private VisioInfosLesen, called through reflection with a file path. It reads a
''' drawing, writes VisioExport.txt into the drawing's folder and reports the outcome in a message
''' box. The export has one "Label: Value" line per custom-property row, in page, shape and row
''' order.
''' </summary>
Public Class VisiozugriffTests
    ''' <summary>
    ''' Calls Form1's export on a real form, as its button does once a file is chosen.
    ''' </summary>
    Private Shared Function Exportieren(ByVal strDatei As String) As List(Of String)
        Using frm As New Form1
            Dim lesen As MethodInfo = GetType(Form1).GetMethod("VisioInfosLesen", BindingFlags.Instance Or BindingFlags.NonPublic)
            Return Abfangen(Sub() lesen.Invoke(frm, {strDatei}))
        End Using
    End Function

    Private Shared Function Export(ByVal strDatei As String) As String()
        ' Ablegen gives each drawing its own temp folder, so every test reads only its own export.
        Return IO.File.ReadAllLines(IO.Path.Combine(IO.Path.GetDirectoryName(strDatei), "VisioExport.txt"))
    End Function

    <Fact>
    Public Sub ExportiertJedeZeileAllerSeitenUndFormen()
        ' The element order inside each Prop is ignored, since Open finds Value and Label by name.
        ' The Prompt "m²" is not exported, and a Shape with no Prop adds no line.
        Dim strDatei As String = Ablegen(
            <VisioDocument xmlns="http://schemas.microsoft.com/visio/2003/core">
                <Pages>
                    <Page><Shapes>
                        <Shape>
                            <Prop><Value>A101</Value><Label>Raum</Label></Prop>
                            <Prop><Value>20</Value><Prompt>m²</Prompt><Label>Fläche</Label></Prop>
                        </Shape>
                        <Shape/>
                    </Shapes></Page>
                    <Page><Shapes>
                        <Shape><Prop><Label>Raum</Label><Value>B201</Value></Prop></Shape>
                    </Shapes></Page>
                </Pages>
            </VisioDocument>.ToString)

        Assert.Equal({"|Der Datenexport verlief erfolgreich."}, Exportieren(strDatei))
        Assert.Equal({"Raum: A101", "Fläche: 20", "Raum: B201"}, Export(strDatei))
    End Sub

    <Fact>
    Public Sub OhneEigenschaftenSagtDieDateiDas()
        ' There is no namespace here; Open takes the namespace from the root, so the elements are
        ' still found.
        Dim strDatei As String = Ablegen(
            <VisioDocument><Pages><Page><Shapes><Shape/></Shapes></Page></Pages></VisioDocument>.ToString)

        Assert.Equal({"|Der Datenexport verlief erfolgreich."}, Exportieren(strDatei))
        ' The export is still written and still reported as a success, with one line saying that
        ' no properties were found.
        Assert.Equal({"Es wurden keine benutzerdefinierten Eigenschaften gefunden."}, Export(strDatei))
    End Sub

    <Fact>
    Public Sub FehlendeUndUnlesbareDateienEndenInEinerMeldung()
        ' Appending ".fehlt" names a missing file in a folder that exists, so the check that no
        ' export was written is meaningful.
        Dim strFehlt As String = Ablegen("") & ".fehlt"
        Dim meldung As String = Assert.Single(Exportieren(strFehlt))
        Assert.StartsWith("|Der Dateiname ist falsch", meldung)
        Assert.False(IO.File.Exists(IO.Path.Combine(IO.Path.GetDirectoryName(strFehlt), "VisioExport.txt")))

        ' Text that is not XML makes XDocument.Load throw, which gives a message other than the
        ' missing-file one.
        meldung = Assert.Single(Exportieren(Ablegen("keine Zeichnung")))
        Assert.StartsWith("|es trat ein Fehler auf", meldung)
    End Sub

    <Fact>
    Public Sub AbbrechenSchliesstDasFenster()
        Dim frm As New Form1
        frm.Show()
        ' The form is shown modelessly, so the cancel button's close also disposes it.
        frm.CancelButton.PerformClick()
        Assert.True(frm.IsDisposed)
    End Sub
End Class
