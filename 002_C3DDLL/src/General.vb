Imports Autodesk.AutoCAD.ApplicationServices
Imports Autodesk.AutoCAD.DatabaseServices

Namespace C3DDLL
    ''' <summary>
    ''' Routines the report dialogs share: drawing units, station texts, the help file and opening
    ''' a report.
    ''' </summary>
    Public Module General
        ' The window handle Windows HTML Help returned for the last help asked for.
        Public ReportsHH_hWnd As Long

        Public Declare Ansi Function ReportsHtmlHelp Lib "hhctrl.ocx" Alias "HtmlHelpA" (ByVal hwndCaller As Long, ByVal pszFile As String, ByVal uCommand As Integer, ByVal dwData As Long) As Long

        ' The reports' help file lies in Civil 3D's folder.
        Public Function getReportsHelpFile() As String
            Return IO.Path.Combine(DLLC3DDLLCommands.g_oCivilApp.Path, "C3DDLLRelatorios.chm")
        End Function

        Public Function GetUnitStr() As String
            If Application.DocumentManager.MdiActiveDocument.Database.Insunits = UnitsValue.Feet Then
                Return "Feet"
            End If
            Return "Meters"
        End Function

        ''' <summary>
        ''' A station text in metres: "E+R" is E estacas of stationIncrement (20 m where no
        ''' alignment is given) plus R; a plain number stays as it is.
        ''' </summary>
        Public Function GetRawStation(ByVal station As String, Optional ByVal stationIncrement As Double = 20) As Double
            Dim parts() As String = station.Trim().Split("+"c)
            Dim whole As Long
            Dim rest As Double
            Dim culture As Globalization.CultureInfo = Globalization.CultureInfo.InvariantCulture
            If parts.Length = 1 AndAlso Double.TryParse(parts(0), Globalization.NumberStyles.Float, culture, rest) Then
                Return rest
            End If
            If parts.Length = 2 AndAlso Long.TryParse(parts(0), whole) AndAlso Double.TryParse(parts(1), Globalization.NumberStyles.Float, culture, rest) Then
                Return whole * stationIncrement + rest
            End If
            Throw New Autodesk.AutoCAD.Runtime.Exception("Invalid station: " & station)
        End Function

        ' Opens a report with the system's default program.
        Public Sub OpenFileByDefaultBrowser(ByVal fileName As String)
            Process.Start(fileName)
        End Sub
    End Module
End Namespace
