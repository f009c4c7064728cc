Imports Autodesk.AECC.Interop.Land
Imports Autodesk.AECC.Interop.UiLand
Imports C3DDLL.C3DDLL

''' <summary>
''' The calls Criar Relatório makes once the protection key lets it through, on Teste.xml:
''' "Reta Leste" runs east from (E 1000, N 2000) for 100, turns left on R 300 for 120, then runs 50;
''' "Curva Sul" (site Quadra) runs south from (0, 0) from station 40 for 30, then turns right on
''' R 100 for 50. Expected coordinates come from that geometry.
''' </summary>
Public Class ReportTests
    Implements IDisposable

    Private ReadOnly retaLeste, curvaSul As AeccAlignment
    Private ReadOnly arquivo As String = IO.Path.GetTempFileName()

    ''' <summary>
    ''' xUnit builds the class anew for each test, so each test opens Teste.xml again and writes to
    ''' a fresh empty temporary file, which Dispose deletes.
    ''' </summary>
    Public Sub New()
        Autodesk.AutoCAD.ApplicationServices.Application.DocumentManager.Open(IO.Path.Combine(AppDomain.CurrentDomain.BaseDirectory, "Teste.xml"))
        Dim documento As AeccDocument = New AeccApplication().ActiveDocument
        retaLeste = documento.AlignmentsSiteless(0)
        curvaSul = documento.Database.Sites(0).Alignments(0)
    End Sub

    Public Sub Dispose() Implements IDisposable.Dispose
        IO.File.Delete(arquivo)
    End Sub

    Private Shared Function Linha(ByVal ParamArray celulas() As String) As String
        Return String.Join(vbTab, celulas)
    End Function

    <Fact>
    Public Sub AlinhamentoHorizontalWritesEachElementCutToTheRange()
        ' The header fills rows 1 to 3, so appending starts at row 4. Reta Leste's three elements
        ' make "7", then Curva Sul's two, cut to 50–100, make "9".
        Assert.Equal("", ReportWriter.WriteReportHeader(arquivo, "ALINHAMENTOHORIZONTAL", ""))
        Assert.Equal("7", ReportWriter.AppendReportAlinhamentoHorizontal(retaLeste, 0, 270, arquivo, 4))
        Assert.Equal("9", ReportWriter.AppendReportAlinhamentoHorizontal(curvaSul, 50, 100, arquivo, 7))
        Dim linhas() As String = IO.File.ReadAllLines(arquivo)
        Assert.Equal("Relatório de Alinhamento Horizontal", linhas(0))
        Assert.StartsWith("Desenho: Teste.xml" & vbTab & "Data: " & Today.ToString("dd/MM/yyyy"), linhas(1))
        Assert.Equal(Linha("Alinhamento", "Elemento", "Estaca Inicial", "Estaca Final", "Comprimento", "Raio", "Norte Inicial", "Este Inicial", "Norte Final", "Este Final"), linhas(2))
        ' The curve turns 120/300 = 0.4 rad, so it ends at N 2000 + 300(1 − cos 0.4) = 2023.682
        ' and E 1100 + 300 sin 0.4 = 1216.826. Curva Sul's tangent, 40 to 70, is cut to 50–70,
        ' that is 2+10.000 to 3+10.000.
        Assert.Equal({Linha("Reta Leste", "Tangente", "0+0.000", "5+0.000", "100.000", "", "2000.000", "1000.000", "2000.000", "1100.000"),
                      Linha("Reta Leste", "Curva", "5+0.000", "11+0.000", "120.000", "300.000", "2000.000", "1100.000", "2023.682", "1216.826"),
                      Linha("Reta Leste", "Tangente", "11+0.000", "13+10.000", "50.000", "", "2023.682", "1216.826", "2043.153", "1262.879"),
                      Linha("Curva Sul", "Tangente", "2+10.000", "3+10.000", "20.000", "", "-10.000", "0.000", "-30.000", "0.000"),
                      Linha("Curva Sul", "Curva", "3+10.000", "5+0.000", "30.000", "100.000", "-30.000", "0.000", "-59.552", "-4.466")}, linhas.Skip(3))
    End Sub

    <Fact>
    Public Sub AHeaderInAFolderThatDoesNotExistReturnsTheMessage()
        ' The missing folder makes the write fail, and its message comes back instead of "".
        Assert.NotEqual("", ReportWriter.WriteReportHeader(IO.Path.Combine(arquivo & ".naoexiste", "r.xls"), "HORIZONTALPORESTACA", ""))
    End Sub

    <Fact>
    Public Sub AlinhamentoHorizontalComplementarWritesTheElementsOfEachCurve()
        Assert.Equal("", ReportWriter.WriteReportHeader(arquivo, "ALINHAMENTOHORIZONTALCOMPLEMENTAR", ""))
        ' Reta Leste has one curve: 0.4 rad is 22.9183°, T = 300 tan 0.2 = 60.813, PI = 100 +
        ' 60.813 = 8+0.813 and G = 2 asin(20/600) = 3.8204°. Curva Sul's curve is also numbered 1
        ' because it is the first arc of its own alignment.
        Assert.Equal("5", ReportWriter.AppendReportAlinhamentoHorizontalComplementar(retaLeste, 0, 270, arquivo, 4))
        Assert.Equal("6", ReportWriter.AppendReportAlinhamentoHorizontalComplementar(curvaSul, 40, 120, arquivo, 5))
        Assert.Equal({Linha("Alinhamento", "Curva", "PI", "PC", "PT", "Raio", "AC", "T", "D", "G", "E"),
                      Linha("Reta Leste", "1", "8+0.813", "5+0.000", "11+0.000", "300.000", "22.9183", "60.813", "120.000", "3.8204", "6.102"),
                      Linha("Curva Sul", "1", "4+15.534", "3+10.000", "6+0.000", "100.000", "28.6479", "25.534", "50.000", "11.4783", "3.209")}, IO.File.ReadAllLines(arquivo).Skip(2))
    End Sub

    <Fact>
    Public Sub ARangeWithoutCurvesWritesNoRowAndReturnsTheRowGiven()
        ' The curve starts at 100, and a start equal to staEnd lies outside the range, so nothing
        ' is appended and the row given comes back.
        Assert.Equal("4", ReportWriter.AppendReportAlinhamentoHorizontalComplementar(retaLeste, 0, 100, arquivo, 4))
        Assert.Equal("", IO.File.ReadAllText(arquivo))
    End Sub

    <Fact>
    Public Sub HorizontalPorEstacaWritesEveryStepAndTheEndOnce()
        ' g_staInc is set here because no dialog runs to set it.
        DataExtractorHorizontalPorEstaca.g_staInc = 25
        Assert.Equal("", ReportWriter.WriteReportHeader(arquivo, "HORIZONTALPORESTACA", ""))
        ' The stations 0 to 250, every 25, give 11 rows and the end 270 a 12th, so 4 + 12 = 16.
        ' Station 125 lies 25 m into the curve, at 25/300 rad, hence N 2000 + 300(1 − cos(25/300))
        ' = 2001.041.
        Assert.Equal("16", ReportWriter.AppendReportHorizontalPorEstaca(retaLeste, 0, 270, arquivo, 4))
        ' The stations are 45, 70, then 95, which reaches staEnd and is written once as the end: 3
        ' rows, so 19.
        Assert.Equal("19", ReportWriter.AppendReportHorizontalPorEstaca(curvaSul, 45, 95, arquivo, 16))
        Dim linhas() As String = IO.File.ReadAllLines(arquivo)
        Assert.Equal(Linha("Alinhamento", "Estaca", "Norte", "Este"), linhas(2))
        Assert.Equal(Linha("Reta Leste", "1+5.00", "2000.000", "1025.000"), linhas(4))
        Assert.Equal(Linha("Reta Leste", "6+5.00", "2001.041", "1124.971"), linhas(8))
        Assert.Equal(Linha("Reta Leste", "12+10.00", "2035.364", "1244.457"), linhas(13))
        Assert.Equal(Linha("Reta Leste", "13+10.00", "2043.153", "1262.879"), linhas(14))
        Assert.Equal({"2+5.00", "3+10.00", "4+15.00"}, linhas.Skip(15).Select(Function(l) l.Split(vbTab(0))(1)))
    End Sub

    <Fact>
    Public Sub ARangeShorterThanOneStepGivesItsStartAndEnd()
        DataExtractorHorizontalPorEstaca.g_staInc = 25
        ' After 10 the next step, 35, passes 20, so 20 is the last row; with no header written,
        ' the file holds just these two.
        Assert.Equal("6", ReportWriter.AppendReportHorizontalPorEstaca(retaLeste, 10, 20, arquivo, 4))
        Assert.Equal({Linha("Reta Leste", "0+10.00", "2000.000", "1010.000"), Linha("Reta Leste", "1+0.00", "2000.000", "1020.000")}, IO.File.ReadAllLines(arquivo))
    End Sub
End Class
