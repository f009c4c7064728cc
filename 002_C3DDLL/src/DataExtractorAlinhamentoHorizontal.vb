Imports Autodesk.AECC.Interop.Land

Namespace C3DDLL
    ''' <summary>
    ''' Takes from an alignment the values of the Alinhamento Horizontal reports: its elements
    ''' (tangents and circular curves) and the elements of its curves.
    ''' </summary>
    Public Module DataExtractorAlinhamentoHorizontal
        ' The station increment the dialogs set: 50 for a drawing in feet, 25 otherwise.
        Public g_staInc As Double

        Public Class Elemento
            Public Curva As Boolean
            Public EstacaInicial, EstacaFinal, Comprimento, Raio As Double
            Public NorteInicial, EsteInicial, NorteFinal, EsteFinal As Double
        End Class

        Public Class ElementosCurva
            Public Numero As Integer
            Public PI, PC, PT, Raio, AC, T, D, G, E As Double
        End Class

        ' The alignment's elements that lie between staStart and staEnd, each cut to them.
        Public Function Elementos(ByVal oAlignment As AeccAlignment, ByVal staStart As Double, ByVal staEnd As Double) As List(Of Elemento)
            Elementos = New List(Of Elemento)
            For Each oEntity As AeccAlignmentEntity In oAlignment.Entities
                If oEntity.EndingStation > staStart And oEntity.StartingStation < staEnd Then
                    Dim oElemento As New Elemento
                    oElemento.Curva = TypeOf oEntity Is AeccAlignmentArc
                    oElemento.EstacaInicial = Math.Max(oEntity.StartingStation, staStart)
                    oElemento.EstacaFinal = Math.Min(oEntity.EndingStation, staEnd)
                    oElemento.Comprimento = oElemento.EstacaFinal - oElemento.EstacaInicial
                    If oElemento.Curva Then
                        oElemento.Raio = CType(oEntity, AeccAlignmentArc).Radius
                    End If
                    oAlignment.PointLocation(oElemento.EstacaInicial, 0, oElemento.EsteInicial, oElemento.NorteInicial)
                    oAlignment.PointLocation(oElemento.EstacaFinal, 0, oElemento.EsteFinal, oElemento.NorteFinal)
                    Elementos.Add(oElemento)
                End If
            Next
        End Function

        ' The elements of each circular curve that lies between staStart and staEnd, numbered
        ' from 1 in the alignment; G is for a chord of one estaca.
        Public Function Curvas(ByVal oAlignment As AeccAlignment, ByVal staStart As Double, ByVal staEnd As Double) As List(Of ElementosCurva)
            Curvas = New List(Of ElementosCurva)
            Dim nCurva As Integer = 0
            For Each oEntity As AeccAlignmentEntity In oAlignment.Entities
                If TypeOf oEntity Is AeccAlignmentArc Then
                    nCurva = nCurva + 1
                    If oEntity.EndingStation > staStart And oEntity.StartingStation < staEnd Then
                        Dim oCurva As New ElementosCurva
                        Dim dAngulo As Double
                        oCurva.Numero = nCurva
                        oCurva.Raio = CType(oEntity, AeccAlignmentArc).Radius
                        oCurva.D = oEntity.Length
                        dAngulo = oCurva.D / oCurva.Raio
                        oCurva.AC = dAngulo * 180 / Math.PI
                        oCurva.T = oCurva.Raio * Math.Tan(dAngulo / 2)
                        oCurva.E = oCurva.Raio * (1 / Math.Cos(dAngulo / 2) - 1)
                        oCurva.G = 2 * Math.Asin(oAlignment.StationIndexIncrement / (2 * oCurva.Raio)) * 180 / Math.PI
                        oCurva.PC = oEntity.StartingStation
                        oCurva.PT = oEntity.EndingStation
                        oCurva.PI = oCurva.PC + oCurva.T
                        Curvas.Add(oCurva)
                    End If
                End If
            Next
        End Function
    End Module
End Namespace
