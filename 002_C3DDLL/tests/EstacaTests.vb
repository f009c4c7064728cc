Imports Autodesk.AECC.Interop.Land
Imports C3DDLL.C3DDLL

Public Class EstacaTests
    Private Shared ReadOnly Alinhamento As New AeccAlignment With {.StationIndexIncrement = 20}

    <Fact>
    Public Sub StationsFormatAsEstacasAndCarryARestThatRoundsUp()
        ' 1234.56 / 20 = 61.728, so there are 61 estacas and a rest of 1234.56 − 1220 = 14.56,
        ' shown with three decimals or two.
        Assert.Equal("61+14.560", Util.formataEstacaExibeAlinhHorizontal(Alinhamento, 1234.56))
        Assert.Equal("61+14.56", Util.formataEstacaExibeHorizontalPorEstaca(Alinhamento, 1234.56))
        ' The rest 19.9996 rounds to 20.000, a whole estaca, so it carries into 62+0.000.
        Assert.Equal("62+0.000", Util.formataEstacaExibeAlinhHorizontal(Alinhamento, 1239.9996))
        Assert.Equal("0+0.000", Util.formataEstacaExibeAlinhHorizontal(Alinhamento, 0))
    End Sub

    <Fact>
    Public Sub EstacaTextsAndPlainNumbersReadBackAsMetres()
        Assert.Equal(1234.56, Util.valorEstaca("61+14.560", New AeccAlignment With {.StationIndexIncrement = 20}), 6)
        ' At 24.6 the same text is 61 × 24.6 + 14.56 = 1515.16.
        Assert.Equal(1515.16, Util.valorEstaca("61+14.560", New AeccAlignment With {.StationIndexIncrement = 24.6}), 6)
        ' The spaces are trimmed and the default 20 applies: 3 × 20 + 5 = 65.
        Assert.Equal(65, General.GetRawStation(" 3+5 "), 6)
        Assert.Equal(1234.56, General.GetRawStation("1234.56"), 6)
    End Sub

    <Theory>
    <InlineData("")>
    <InlineData("abc")>
    <InlineData("1+2+3")>
    <InlineData("1.5+2")>
    Public Sub AnUnreadableStationThrowsTheExceptionTheFormsCatch(ByVal texto As String)
        ' "" and "abc" are not numbers, "1+2+3" has three parts, and "1.5" is no whole estaca
        ' count.
        Assert.Throws(Of Autodesk.AutoCAD.Runtime.Exception)(Function() General.GetRawStation(texto))
    End Sub

    <Fact>
    Public Sub TheMissingProtectionKeyIsRefusedWithAMessage()
        Assert.Contains("hardlock", Util.ChecaHardLock())
    End Sub

    <Fact>
    Public Sub TheReportLiesBesideTheDrawing()
        Assert.Equal(IO.Path.Combine("obras", "x") & IO.Path.DirectorySeparatorChar, Util.getDiretorio(IO.Path.Combine("obras", "x", "desenho.dwg")))
    End Sub
End Class
