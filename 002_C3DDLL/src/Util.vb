Imports Autodesk.AECC.Interop.Land

Namespace C3DDLL
    ''' <summary>
    ''' Estaca texts of an alignment, the drawing's folder and the protection key.
    ''' </summary>
    Public Module Util
        ' The folder of a file, with its trailing separator.
        Public Function getDiretorio(ByVal sArquivo As String) As String
            Return IO.Path.GetDirectoryName(sArquivo) & IO.Path.DirectorySeparatorChar
        End Function

        ' "E+R" with three decimals, E counted in the alignment's StationIndexIncrement.
        Public Function formataEstacaExibeAlinhHorizontal(ByVal oAlignment As AeccAlignment, ByVal estaca As Double) As String
            Return formataEstaca(estaca, oAlignment.StationIndexIncrement, 3)
        End Function

        ' "E+R" with two decimals, as GetStationStringWithEquations shows it.
        Public Function formataEstacaExibeHorizontalPorEstaca(ByVal oAlignment As AeccAlignment, ByVal estaca As Double) As String
            Return formataEstaca(estaca, oAlignment.StationIndexIncrement, 2)
        End Function

        ' An estaca text back to metres at the alignment's increment.
        Public Function valorEstaca(ByVal estaca As String, ByVal oAlignment As AeccAlignment) As Double
            Return General.GetRawStation(estaca, oAlignment.StationIndexIncrement)
        End Function

        ' "" when the protection key is present, else the message to show.
        Public Function ChecaHardLock() As String
            If Hardlock.Key.IsPresent() Then
                Return ""
            End If
            Return "Chave de proteção (hardlock) não encontrada. Conecte a chave e tente novamente."
        End Function

        Private Function formataEstaca(ByVal estaca As Double, ByVal incremento As Double, ByVal casas As Integer) As String
            Dim inteiras As Double = Math.Floor(estaca / incremento)
            Dim resto As Double = Math.Round(estaca - inteiras * incremento, casas, MidpointRounding.AwayFromZero)
            ' A rest that rounds up to a whole estaca carries into E.
            If resto >= incremento Then
                inteiras = inteiras + 1
                resto = 0
            End If
            Return inteiras.ToString(Globalization.CultureInfo.InvariantCulture) & "+" & resto.ToString("F" & casas, Globalization.CultureInfo.InvariantCulture)
        End Function
    End Module
End Namespace
