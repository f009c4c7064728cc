Imports Autodesk.AECC.Interop.Land
Imports Autodesk.AutoCAD.ApplicationServices

Namespace C3DDLL
    ''' <summary>
    ''' Writes the reports: spreadsheets of tab-separated text, one line a row, which Excel and
    ''' LibreOffice open as .xls. Each function returns "" (the header) or the next row's number
    ''' as text (the appends) once written, else the error's message.
    ''' </summary>
    Public Module ReportWriter
        ' Creates or overwrites the file with rows 1 to 3: the title, the drawing and the date, and
        ' the column headings of the report's kind.
        Public Function WriteReportHeader(ByVal sFileName As String, ByVal sReportType As String, ByVal sComplement As String) As String
            Try
                Dim sTitle As String = ""
                Dim sHeadings As String = ""
                Select Case sReportType
                    Case "ALINHAMENTOHORIZONTAL"
                        sTitle = "Relatório de Alinhamento Horizontal"
                        sHeadings = "Alinhamento|Elemento|Estaca Inicial|Estaca Final|Comprimento|Raio|Norte Inicial|Este Inicial|Norte Final|Este Final"
                    Case "ALINHAMENTOHORIZONTALCOMPLEMENTAR"
                        sTitle = "Relatório de Alinhamento Horizontal Complementar"
                        sHeadings = "Alinhamento|Curva|PI|PC|PT|Raio|AC|T|D|G|E"
                    Case "HORIZONTALPORESTACA"
                        sTitle = "Relatório Horizontal por Estaca"
                        sHeadings = "Alinhamento|Estaca|Norte|Este"
                End Select
                Dim sDrawing As String = "Desenho: " & IO.Path.GetFileName(Application.DocumentManager.MdiActiveDocument.Name) & vbTab & "Data: " & Today.ToString("dd/MM/yyyy")
                If sComplement <> "" Then
                    sDrawing = sDrawing & vbTab & sComplement
                End If
                IO.File.WriteAllText(sFileName, sTitle & vbCrLf & sDrawing & vbCrLf & sHeadings.Replace("|", vbTab) & vbCrLf, Text.Encoding.UTF8)
                Return ""
            Catch ex As Exception
                Return ex.Message
            End Try
        End Function

        ' One row per element (tangent or curve) between staStart and staEnd, cut to them.
        Public Function AppendReportAlinhamentoHorizontal(ByVal oAlignment As AeccAlignment, ByVal staStart As Double, ByVal staEnd As Double, ByVal sFileName As String, ByVal row As Long) As String
            Return Acrescenta(sFileName, row, Function() DataExtractorAlinhamentoHorizontal.Elementos(oAlignment, staStart, staEnd).Select(Function(oElemento) _
                String.Join(vbTab, oAlignment.Name, If(oElemento.Curva, "Curva", "Tangente"), _
                    Util.formataEstacaExibeAlinhHorizontal(oAlignment, oElemento.EstacaInicial), _
                    Util.formataEstacaExibeAlinhHorizontal(oAlignment, oElemento.EstacaFinal), _
                    Numero(oElemento.Comprimento), If(oElemento.Curva, Numero(oElemento.Raio), ""), _
                    Numero(oElemento.NorteInicial), Numero(oElemento.EsteInicial), Numero(oElemento.NorteFinal), Numero(oElemento.EsteFinal))))
        End Function

        ' One row of elements per circular curve between staStart and staEnd.
        Public Function AppendReportAlinhamentoHorizontalComplementar(ByVal oAlignment As AeccAlignment, ByVal staStart As Double, ByVal staEnd As Double, ByVal sFileName As String, ByVal row As Long) As String
            Return Acrescenta(sFileName, row, Function() DataExtractorAlinhamentoHorizontal.Curvas(oAlignment, staStart, staEnd).Select(Function(oCurva) _
                String.Join(vbTab, oAlignment.Name, CStr(oCurva.Numero), _
                    Util.formataEstacaExibeAlinhHorizontal(oAlignment, oCurva.PI), _
                    Util.formataEstacaExibeAlinhHorizontal(oAlignment, oCurva.PC), _
                    Util.formataEstacaExibeAlinhHorizontal(oAlignment, oCurva.PT), _
                    Numero(oCurva.Raio), Numero(oCurva.AC, 4), Numero(oCurva.T), Numero(oCurva.D), Numero(oCurva.G, 4), Numero(oCurva.E))))
        End Function

        ' One row per station from staStart every DataExtractorHorizontalPorEstaca.g_staInc, and staEnd.
        Public Function AppendReportHorizontalPorEstaca(ByVal oAlignment As AeccAlignment, ByVal staStart As Double, ByVal staEnd As Double, ByVal sFileName As String, ByVal row As Long) As String
            Return Acrescenta(sFileName, row, Function() DataExtractorHorizontalPorEstaca.Pontos(oAlignment, staStart, staEnd).Select(Function(oPonto) _
                String.Join(vbTab, oAlignment.Name, Util.formataEstacaExibeHorizontalPorEstaca(oAlignment, oPonto.Estaca), Numero(oPonto.Norte), Numero(oPonto.Este))))
        End Function

        ' Appends the rows and returns the next row's number, or the error's message.
        Private Function Acrescenta(ByVal sFileName As String, ByVal row As Long, ByVal linhas As Func(Of IEnumerable(Of String))) As String
            Try
                Dim novas As List(Of String) = linhas().ToList()
                IO.File.AppendAllLines(sFileName, novas)
                Return CStr(row + novas.Count)
            Catch ex As Exception
                Return ex.Message
            End Try
        End Function

        Private Function Numero(ByVal valor As Double, Optional ByVal casas As Integer = 3) As String
            Return valor.ToString("F" & casas, Globalization.CultureInfo.InvariantCulture)
        End Function
    End Module
End Namespace
