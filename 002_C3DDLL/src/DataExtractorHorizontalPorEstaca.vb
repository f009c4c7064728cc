Imports Autodesk.AECC.Interop.Land

Namespace C3DDLL
    ''' <summary>
    ''' Takes from an alignment the stations and coordinates of the Horizontal por Estaca report.
    ''' </summary>
    Public Module DataExtractorHorizontalPorEstaca
        ' The step between stations, which the dialog sets: 50 for a drawing in feet, 25 otherwise.
        Public g_staInc As Double

        Public Class Ponto
            Public Estaca, Norte, Este As Double
        End Class

        ' The points from staStart every g_staInc, and staEnd as the last, once.
        Public Function Pontos(ByVal oAlignment As AeccAlignment, ByVal staStart As Double, ByVal staEnd As Double) As List(Of Ponto)
            Pontos = New List(Of Ponto)
            Dim nPasso As Long = 0
            Dim estaca As Double = staStart
            Do
                Dim oPonto As New Ponto
                oPonto.Estaca = estaca
                oAlignment.PointLocation(estaca, 0, oPonto.Este, oPonto.Norte)
                Pontos.Add(oPonto)
                If estaca = staEnd Then
                    Exit Do
                End If
                nPasso = nPasso + 1
                estaca = staStart + nPasso * g_staInc
                If Math.Round(estaca, 3) >= Math.Round(staEnd, 3) Then
                    estaca = staEnd
                End If
            Loop
        End Function
    End Module
End Namespace
