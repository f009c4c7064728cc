' Builds a Civil 3D dialog that lists the alignments of the active drawing, lets the user tick
' which to include and trim each one's start and end station, and passes them to ReportWriter to
' build an .xls report. FillGrid loads siteless alignments, then each site's alignments, into the
' ListView and, in the same order, into g_alignArr, so a row index finds its alignment. Selecting
' a row copies its stations into the two edit boxes; LostFocus validates an edit and TextChanged
' writes it back into the row. ExecuteButton reads each checked row's station text, writes the
' header and appends one block per alignment. The shared DLLC3DDLLCommands references must be set
' before the form loads and are cleared on close or cancel.
Imports Autodesk.AECC.Interop.Land
Imports Autodesk.AECC.Interop.UiLand
Imports Autodesk.AECC.Interop.Roadway
Imports Autodesk.AutoCAD.Interop
Imports Autodesk.AutoCAD.Interop.Common
Imports Autodesk.AutoCAD.ApplicationServices
Imports C3DDLL.C3DDLL


Public Class frmHorizontalporEstaca

    ''' <summary>
    ''' Alignment of the selected row, set in ListView_SelectedIndexChanged; both LostFocus handlers
    ''' blank their edit and stop while it is Nothing.
    ''' </summary>
    Private g_oAlignment As AeccAlignment
    Private g_sFileName As String
    ''' <summary>
    ''' Report path, defaulted in Load beside the drawing, replaced by FileSelectionButton and used
    ''' by ExecuteButton for header, rows and opening.
    ''' </summary>
    Private g_reportFileName As String
    ''' <summary>
    ''' Raw station bounds of the selected row: a new start may not exceed g_EndStation, and a new
    ''' end may not fall below g_StartStation.
    ''' </summary>
    Private g_StartStation As Double
    Private g_EndStation As Double
    ''' <summary>
    ''' Alignment objects kept parallel to ListView rows, so g_alignArr(item.Index) is that row's
    ''' alignment.
    ''' </summary>
    Private g_alignArr() As Object

    ''' <summary>
    ''' Positions in ListViewItem.SubItems; position 0 is the item's own empty text under the
    ''' "Incluir" check column, and FillGrid adds subitems 1 to 5.
    ''' </summary>
    Private Const nIncludeIndex As Integer = 0
    Private Const nNameIndex As Integer = 1
    Private Const nDescriptionIndex As Integer = 2
    Private Const nStationStartIndex As Integer = 3
    Private Const nStationEndIndex As Integer = 4
    Private Const nLastIndex As Integer = 4
    Private sCaptionArr() As String

    ''' <summary>
    ''' Releases the shared Civil 3D references and the selected alignment, the same clearing
    ''' CancelButton_Click does.
    ''' </summary>
    Private Sub frmHorizontalporEstaca_FormClosed(ByVal sender As Object, ByVal e As System.Windows.Forms.FormClosedEventArgs) Handles Me.FormClosed
        Try
            DLLC3DDLLCommands.g_oCivilApp = Nothing
            DLLC3DDLLCommands.g_oAeccDoc = Nothing
            DLLC3DDLLCommands.g_oAeccDb = Nothing
            g_oAlignment = Nothing
        Catch Err As Autodesk.AutoCAD.Runtime.Exception

            MsgBox(Err.Message)
        End Try
    End Sub

    Private Sub frmHorizontalporEstaca_Load(ByVal sender As Object, ByVal e As System.EventArgs) Handles MyBase.Load

        Try
            ' A non-empty message from the hard-lock check closes the form through the cancel
            ' handler before any drawing data is read.
            Dim msg As String = Util.ChecaHardLock()
            If msg <> "" Then
                MsgBox(msg)
                CancelButton_Click(sender, e) 'sair
                Exit Sub
            End If

            g_sFileName = DLLC3DDLLCommands.g_oCivilApp.Path ' esta linha faz com que o aplicativo trave se for chamada antes da escolha do alinhamento correto quando existirem dois mesmo alinhamentos no mesmo arquivo.

            Dim oDoc As Document = Autodesk.AutoCAD.ApplicationServices.Core.Application.DocumentManager.MdiActiveDocument
            Dim sFile As String = oDoc.Name
            ' Default report sits in the active drawing's directory under a fixed file name.
            g_reportFileName = Util.getDiretorio(sFile) & "RelHorizontalporEstaca.xls"
            ' Shared increment later checked by ExecuteButton, which refuses values below 0.01.
            DataExtractorHorizontalPorEstaca.g_staInc = GetDefaultInc()
            ReportFileNameEdit.Text = g_reportFileName
            ProgressBar.Minimum = 0
            ProgressBar.Maximum = 100
            ProgressBar.Visible = False
            progressBarLabel.Visible = False
            GetCaptions()
            ' Six columns matching the check column and the five subitems FillGrid adds per row.
            ListView.Columns.Add(sCaptionArr(0), 40, HorizontalAlignment.Left)
            ListView.Columns.Add(sCaptionArr(1), 100, HorizontalAlignment.Left)
            ListView.Columns.Add(sCaptionArr(2), 100, HorizontalAlignment.Left)
            ListView.Columns.Add(sCaptionArr(3), 80, HorizontalAlignment.Left)
            ListView.Columns.Add(sCaptionArr(4), 80, HorizontalAlignment.Left)
            ListView.Columns.Add(sCaptionArr(5), 80, HorizontalAlignment.Left)
            FillGrid()
            ' The station edits stay disabled until a row is selected, since until then there is
            ' no alignment to validate against.
            StartStaEdit.Enabled = False
            EndStaEdit.Enabled = False
        Catch Err As Autodesk.AutoCAD.Runtime.Exception

            MsgBox(Err.Message)
        End Try
    End Sub

    ''' <summary>
    ''' Fills the list from siteless alignments first, then from each site, storing each alignment
    ''' at the same index as its row.
    ''' </summary>
    Private Sub FillGrid()

        Dim oSite As AeccSite
        Dim oSites As AeccSites
        Dim oAlignment As AeccAlignment
        Dim listitem As ListViewItem
        Dim lCount As Long
        Dim lTotalCount As Long

        oSites = DLLC3DDLLCommands.g_oAeccDb.Sites
        ' With neither sites nor siteless alignments the list stays empty and ExecuteButton exits
        ' at once.
        If oSites.Count <> 0 Or DLLC3DDLLCommands.g_oAeccDoc.AlignmentsSiteless.Count <> 0 Then
            lCount = 0
            lTotalCount = DLLC3DDLLCommands.g_oAeccDoc.AlignmentsSiteless.Count
            ' ReDim uses lTotalCount as upper bound, one slot beyond the rows; e.g. 2 siteless
            ' alignments give bounds 0..2, and a site with 3 more grows it to 0..5 with rows 0..4
            ' filled.
            ReDim Preserve g_alignArr(lTotalCount)

            For Each oAlignment In DLLC3DDLLCommands.g_oAeccDoc.AlignmentsSiteless
                listitem = New ListViewItem
                listitem.SubItems.Add(oAlignment.Name)
                listitem.SubItems.Add(oAlignment.Description)
                ' Siteless rows show stations through Util.formataEstacaExibeHorizontalPorEstaca,
                ' while site rows below use GetStationStringWithEquations; ExecuteButton reads
                ' either text back with Util.valorEstaca.
                listitem.SubItems.Add(Util.formataEstacaExibeHorizontalPorEstaca(oAlignment, oAlignment.StartingStation))
                listitem.SubItems.Add(Util.formataEstacaExibeHorizontalPorEstaca(oAlignment, oAlignment.EndingStation))
                listitem.SubItems.Add(CStr(oAlignment.StationIndexIncrement))
                listitem.Checked = True
                ' The first time this changes the checkbox, CheckedChanged fires and re-checks
                ' every row already added.
                CheckBox1.Checked = True
                g_alignArr(lCount) = oAlignment
                lCount += 1
                ListView.Items.Add(listitem)
            Next
            For Each oSite In DLLC3DDLLCommands.g_oAeccDb.Sites
                lTotalCount = lTotalCount + oSite.Alignments.Count
                ReDim Preserve g_alignArr(lTotalCount)
                For Each oAlignment In oSite.Alignments
                    listitem = New ListViewItem
                    listitem.SubItems.Add(oAlignment.Name)
                    listitem.SubItems.Add(oAlignment.Description)
                    listitem.SubItems.Add(oAlignment.GetStationStringWithEquations(oAlignment.StartingStation))
                    listitem.SubItems.Add(oAlignment.GetStationStringWithEquations(oAlignment.EndingStation))
                    listitem.SubItems.Add(CStr(oAlignment.StationIndexIncrement))
                    listitem.Checked = True
                    CheckBox1.Checked = True
                    g_alignArr(lCount) = oAlignment
                    lCount += 1
                    ListView.Items.Add(listitem)
                Next
            Next
        End If
    End Sub

    Private Sub GetCaptions()
        ' Upper bound 6 gives seven slots; only 0 to 5 are filled, one per column.
        ReDim sCaptionArr(6)
        sCaptionArr(0) = "Incluir"
        sCaptionArr(1) = "Nome"
        sCaptionArr(2) = "Descrição"
        sCaptionArr(3) = "Estaca Inicial"
        sCaptionArr(4) = "Estaca Final"
        sCaptionArr(5) = "Valor da Estaca"
    End Sub

    ''' <summary>
    ''' Returns 50 when General.GetUnitStr reports "Feet" and 25 for anything else.
    ''' </summary>
    Private Function GetDefaultInc() As Double

        If General.GetUnitStr = "Feet" Then
            GetDefaultInc = 50
        Else
            GetDefaultInc = 25
        End If
    End Function
    ''' <summary>
    ''' Round-trips a raw station through the display format and back, so range checks compare
    ''' against the same precision the edit box shows.
    ''' </summary>
    Private Function GetRoundedStationVal(ByVal rawVal As Double, ByVal oAlignment As AeccAlignment) As Double

        GetRoundedStationVal = General.GetRawStation(Util.formataEstacaExibeHorizontalPorEstaca(oAlignment, rawVal))
    End Function

    ''' <summary>
    ''' Opens the reports help file through General.ReportsHtmlHelp and keeps the returned handle in
    ''' General.ReportsHH_hWnd.
    ''' </summary>
    Private Sub HelpButton_Click(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles HelpButton.Click
        Try
            Dim argHelpFile As String
            argHelpFile = General.getReportsHelpFile()
            General.ReportsHH_hWnd = General.ReportsHtmlHelp(0, argHelpFile, 15, 5790)
        Catch Err As Autodesk.AutoCAD.Runtime.Exception

            MsgBox(Err.Message)
        End Try
    End Sub
    Private Sub EndStaEdit_KeyPress(ByVal sender As Object, ByVal e As System.Windows.Forms.KeyPressEventArgs) Handles EndStaEdit.KeyPress
        Try

            ' Digits, '.', '+', '-' and backspace are the accepted station characters. Any other
            ' key beeps and is kept out, bar control keys such as Ctrl+V, so parsing in LostFocus
            ' still checks the text.
            If e.KeyChar <> ControlChars.Back And (e.KeyChar < "0"c Or e.KeyChar > "9"c) And e.KeyChar <> "."c And e.KeyChar <> "+" And e.KeyChar <> "-" Then
                Beep()
                e.Handled = Not Char.IsControl(e.KeyChar)
            End If
        Catch Err As Autodesk.AutoCAD.Runtime.Exception

            MsgBox(Err.Message)
        End Try
    End Sub

    ''' <summary>
    ''' Validates the typed end station against the selected alignment and normalises its text.
    ''' </summary>
    Private Sub EndStaEdit_LostFocus(ByVal sender As Object, ByVal e As System.EventArgs) Handles EndStaEdit.LostFocus

        Try
            Dim newVal As Double
            Dim oListItem As ListViewItem = Nothing

            If ListView.SelectedItems.Count > 0 Then
                oListItem = ListView.SelectedItems(0)
            End If
            If g_oAlignment Is Nothing Or oListItem Is Nothing Then
                EndStaEdit.Text = ""
                Exit Sub
            End If

            ' A parse failure raised as an AutoCAD runtime exception keeps the last accepted end
            ' station.
            Try
                newVal = General.GetRawStation(EndStaEdit.Text)
            Catch Err As Autodesk.AutoCAD.Runtime.Exception
                MsgBox("Please input right format for station.")
                newVal = g_EndStation
            End Try

            ' Accepted range runs from the current start to the alignment end in display
            ' precision; e.g. with start 200 and an alignment ending at 1000, typing 150 resets
            ' the value to 1000.
            If newVal > GetRoundedStationVal(g_oAlignment.EndingStation, g_oAlignment) Or newVal < g_StartStation Then
                MsgBox("The EndStation Value is out of range")
                newVal = g_oAlignment.EndingStation
            End If
            g_EndStation = newVal
            ' Rewriting the text fires EndStaEdit_TextChanged, which copies it into the selected
            ' row where ExecuteButton reads it.
            EndStaEdit.Text = Util.formataEstacaExibeHorizontalPorEstaca(g_oAlignment, newVal)
        Catch Err As Autodesk.AutoCAD.Runtime.Exception

            MsgBox(Err.Message)
        End Try
    End Sub

    ''' <summary>
    ''' Mirrors the edit text into the selected row's end-station subitem; with no selection nothing
    ''' is stored.
    ''' </summary>
    Private Sub EndStaEdit_TextChanged(ByVal sender As Object, ByVal e As System.EventArgs) Handles EndStaEdit.TextChanged
        Try

            Dim oListItem As ListViewItem = Nothing
            If ListView.SelectedItems.Count > 0 Then
                oListItem = ListView.SelectedItems(0)
            End If
            If oListItem Is Nothing Then
                Exit Sub
            End If

            oListItem.SubItems(nStationEndIndex).Text = EndStaEdit.Text
        Catch Err As Autodesk.AutoCAD.Runtime.Exception

            MsgBox(Err.Message)
        End Try
    End Sub

    ''' <summary>
    ''' Same key filter as the end-station field.
    ''' </summary>
    Private Sub StartStaEdit_KeyPress(ByVal sender As Object, ByVal e As System.Windows.Forms.KeyPressEventArgs) Handles StartStaEdit.KeyPress
        Try

            If e.KeyChar <> ControlChars.Back And (e.KeyChar < "0"c Or e.KeyChar > "9"c) And e.KeyChar <> "."c And e.KeyChar <> "+" And e.KeyChar <> "-" Then
                Beep()
                e.Handled = Not Char.IsControl(e.KeyChar)
            End If
        Catch Err As Autodesk.AutoCAD.Runtime.Exception

            MsgBox(Err.Message)
        End Try
    End Sub

    Private Sub StartStaEdit_LostFocus(ByVal sender As Object, ByVal e As System.EventArgs) Handles StartStaEdit.LostFocus

        Try
            Dim newVal As Double
            Dim oListItem As ListViewItem = Nothing

            If ListView.SelectedItems.Count > 0 Then
                oListItem = ListView.SelectedItems(0)
            End If
            If g_oAlignment Is Nothing Or oListItem Is Nothing Then
                StartStaEdit.Text = ""
                Exit Sub
            End If

            Try
                newVal = General.GetRawStation(StartStaEdit.Text)
            Catch Err As Autodesk.AutoCAD.Runtime.Exception
                MsgBox("Please input right format for station.")
                newVal = g_StartStation
            End Try

            ' Symmetric to the end check: below the rounded alignment start or above the current
            ' end resets to the alignment's own starting station.
            If newVal > g_EndStation Or newVal < GetRoundedStationVal(g_oAlignment.StartingStation, g_oAlignment) Then
                MsgBox("The StartStation Value is out of range")
                newVal = g_oAlignment.StartingStation
            End If
            g_StartStation = newVal
            ' Fires StartStaEdit_TextChanged, which stores the formatted text in the selected row.
            StartStaEdit.Text = Util.formataEstacaExibeHorizontalPorEstaca(g_oAlignment, newVal)
        Catch Err As Autodesk.AutoCAD.Runtime.Exception

            MsgBox(Err.Message)
        End Try
    End Sub

    Private Sub StartStaEdit_TextChanged(ByVal sender As Object, ByVal e As System.EventArgs) Handles StartStaEdit.TextChanged
        Try

            Dim oListItem As ListViewItem = Nothing
            If ListView.SelectedItems.Count > 0 Then
                oListItem = ListView.SelectedItems(0)
            End If
            If oListItem Is Nothing Then
                Exit Sub
            End If

            oListItem.SubItems(nStationStartIndex).Text = StartStaEdit.Text
        Catch Err As Autodesk.AutoCAD.Runtime.Exception

            MsgBox(Err.Message)
        End Try
    End Sub

    Private Sub Frame3_LostFocus(ByVal sender As Object, ByVal e As System.EventArgs) Handles Frame3.LostFocus
    End Sub

    ''' <summary>
    ''' Clears the shared references before closing, so a later run must set them again before
    ''' showing a new form.
    ''' </summary>
    Private Sub CancelButton_Click(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles CancelButton.Click
        Try
            DLLC3DDLLCommands.g_oCivilApp = Nothing
            DLLC3DDLLCommands.g_oAeccDoc = Nothing
            DLLC3DDLLCommands.g_oAeccDb = Nothing
            g_oAlignment = Nothing
            Me.Close()
            Me.Dispose()
        Catch Err As Autodesk.AutoCAD.Runtime.Exception

            MsgBox(Err.Message)
        End Try
    End Sub

    ''' <summary>
    ''' Repeats the hard-lock check, then appends one report block per checked row that has an
    ''' alignment.
    ''' </summary>
    Private Sub ExecuteButton_Click(ByVal sender As Object, ByVal e As System.EventArgs) Handles ExecuteButton.Click
        Try
            Dim msg As String = Util.ChecaHardLock()
            If msg <> "" Then
                MsgBox(msg)
                CancelButton_Click(sender, e) 'sair
                Exit Sub
            End If

            If ListView.Items.Count = 0 Then
                Exit Sub
            End If
            Dim lcount As Integer
            If DataExtractorHorizontalPorEstaca.g_staInc < 0.01 Then
                MsgBox("The station increment value is invalid.")
                Exit Sub
            End If

            Dim msgStr As String
            Dim oAlignment As AeccAlignment
            Dim incI As Single
            Dim oItem As ListViewItem

            Dim i As Integer
            Dim staIni As Double
            Dim staFin As Double


            ' Counts checked rows to split the progress bar.
            For i = 0 To ListView.Items.Count - 1
                If ListView.Items(i).Checked Then
                    lcount = lcount + 1
                End If
            Next
            ' The header takes the bar to 10 and each checked alignment adds 90 divided by the
            ' count; e.g. 3 checked gives 30 each: 10, 40, 70, 100.
            incI = 90 / lcount
            progressBarLabel.Enabled = False
            progressBarLabel.Enabled = True
            progressBarLabel.Visible = True
            ProgressBar.Visible = True

            'Write Header report
            msgStr = ReportWriter.WriteReportHeader(g_reportFileName, "HORIZONTALPORESTACA", "")

            'if the WriteReportHeader function returns an empty string, no error occurred
            If msgStr <> "" Then
                MsgBox(msgStr)
                Exit Sub
            End If

            ProgressBar.Value = 10
            Dim newRow As Long
            ' First row position handed to the writer once the header is written.
            newRow = 4

            For i = 0 To ListView.Items.Count - 1
                oItem = ListView.Items(i)
                If oItem.Checked Then
                    ' Row index doubles as the g_alignArr index because FillGrid stored both in
                    ' the same order.
                    oAlignment = g_alignArr(oItem.Index)
                    If Not oAlignment Is Nothing Then
                        ' Stations come from the row text, which holds either FillGrid's value or
                        ' the edit boxes' last accepted one, turned into numbers by
                        ' Util.valorEstaca.
                        staIni = Util.valorEstaca(oItem.SubItems(nStationStartIndex).Text, oAlignment)
                        staFin = Util.valorEstaca(oItem.SubItems(nStationEndIndex).Text, oAlignment)
                        Dim ret As String
                        ' newRow is the row position handed to the writer. Each call returns the
                        ' next position as a number string. Any other return is an error message,
                        ' and the run stops there.
                        ret = ReportWriter.AppendReportHorizontalPorEstaca(oAlignment, staIni, staFin, g_reportFileName, newRow)
                        If IsNumeric(ret) = True Then
                            newRow = Convert.ToInt32(ret)
                        Else
                            MsgBox(ret)
                            Exit Sub
                        End If

                        ' CInt rounding of the fractional step can overshoot, so the value is
                        ' capped at the bar's maximum of 100.
                        If (ProgressBar.Value + incI) > 100 Then
                            ProgressBar.Value = 100
                        Else
                            ProgressBar.Value = CInt(ProgressBar.Value + incI)
                        End If
                    End If
                End If
                Err.Number = 1
            Next i
            ProgressBar.Value = 100
            ProgressBar.Visible = False
            progressBarLabel.Visible = False

            ' Opens the finished report with General.OpenFileByDefaultBrowser.
            General.OpenFileByDefaultBrowser(g_reportFileName)

        Catch Err As Autodesk.AutoCAD.Runtime.Exception
            MsgBox(Err.Message)
        End Try
    End Sub

    ''' <summary>
    ''' Loads the selected row into the edit boxes and records its bounds and alignment for the
    ''' LostFocus checks.
    ''' </summary>
    Private Sub ListView_SelectedIndexChanged(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles ListView.SelectedIndexChanged
        ' When the selection clears, SelectedItems(0) fails; Resume Next skips each failing line,
        ' so the previous values and alignment stay.
        On Error Resume Next
        StartStaEdit.Enabled = True
        EndStaEdit.Enabled = True
        ' Setting the text fires TextChanged, which writes the same text back into the row.
        StartStaEdit.Text = ListView.SelectedItems(0).SubItems(nStationStartIndex).Text
        EndStaEdit.Text = ListView.SelectedItems(0).SubItems(nStationEndIndex).Text
        ' Bounds are parsed from the row text, not from the alignment, so they reflect any
        ' trimming already made.
        g_StartStation = General.GetRawStation(StartStaEdit.Text)
        g_EndStation = General.GetRawStation(EndStaEdit.Text)
        g_oAlignment = g_alignArr(ListView.SelectedItems(0).Index)
    End Sub

    ''' <summary>
    ''' A chosen name replaces g_reportFileName and the displayed path; the dialog opens on the
    ''' current report path.
    ''' </summary>
    Private Sub FileSelectionButton_Click(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles FileSelectionButton.Click

        Try
            Dim FileSave As New SaveFileDialog()

            FileSave.DefaultExt = "xls"
            FileSave.Title = "Select a XLS File"
            FileSave.Filter = "XLS Files|*.XLS"
            FileSave.FilterIndex = 1
            FileSave.ValidateNames = True
            FileSave.FileName = g_reportFileName

            If FileSave.ShowDialog() Then
                ' Display the path to the selected file in a TextBox.
                g_reportFileName = FileSave.FileName
                ReportFileNameEdit.Text = g_reportFileName
            Else
                Exit Sub
            End If

        Catch Err As Autodesk.AutoCAD.Runtime.Exception

            MsgBox(Err.Message)
        End Try
    End Sub

    ''' <summary>
    ''' Ticks or clears every row to match the checkbox; FillGrid's setting of the box triggers this
    ''' as rows are added.
    ''' </summary>
    Private Sub CheckBox1_CheckedChanged(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles CheckBox1.CheckedChanged

        Try
            Dim i As Integer
            If CheckBox1.Checked Then

                For i = 0 To ListView.Items.Count - 1
                    ListView.Items(i).Checked = True
                Next i
            Else
                For i = 0 To ListView.Items.Count - 1
                    ListView.Items(i).Checked = False
                Next i
            End If
        Catch Err As Autodesk.AutoCAD.Runtime.Exception

            MsgBox(Err.Message)
        End Try
    End Sub

End Class
