' Builds a supplementary horizontal alignment report for Civil 3D alignments. On load it lists
' every siteless and site alignment in a checkable ListView, and on execute it writes a report
' header and then appends one block per checked row to a spreadsheet file. The report reads
' stations only from each row's start and end cells, and the two station text boxes feed those
' cells: LostFocus validates and reformats the typed value, and TextChanged copies the box text
' into the selected row. Selecting a row loads its stations and alignment into g_StartStation,
' g_EndStation and g_oAlignment, which the LostFocus range checks use, while g_alignArr pairs each
' row index with its alignment object.
Imports C3DDLL.C3DDLL.General
Imports C3DDLL.C3DDLL.ReportWriter
Imports C3DDLL.C3DDLL.Util
Imports C3DDLL.C3DDLL.DLLC3DDLLCommands
Imports C3DDLL.C3DDLL.DataExtractorAlinhamentoHorizontal

Imports Autodesk.AECC.Interop.Land
Imports Autodesk.AutoCAD.Interop
Imports Autodesk.AutoCAD.ApplicationServices
Imports Autodesk.AutoCAD.DatabaseServices
Imports Autodesk.AutoCAD.Runtime

Imports Autodesk.AutoCAD.ApplicationServices.Application

Public Class frmAlinhamentoHorizontalComplementar

    ''' <summary>
    ''' Alignment of the currently selected row; set by ListView_SelectedIndexChanged and needed by
    ''' both LostFocus handlers, which blank their box when it is Nothing.
    ''' </summary>
    Private g_oAlignment As AeccAlignment

    Private g_sFileName As String

    ''' <summary>
    ''' Target file for the report; it defaults to a fixed name built from the drawing's name and
    ''' can be replaced through FileSelectionButton_Click.
    ''' </summary>
    Private g_reportFileName As String

    ''' <summary>
    ''' Raw station bounds of the selected row, parsed from its cells on selection; each LostFocus
    ''' handler checks its new value against the other bound, so a typed start past the end, or an
    ''' end before the start, is rejected.
    ''' </summary>
    Private g_StartStation As Double
    Private g_EndStation As Double

    ''' <summary>
    ''' Column positions in the ListView: 0 is the item's own text, which carries the checkbox, and
    ''' 1 to 4 are subitems; the station-increment column sits at nLastIndex + 1, that is 5.
    ''' </summary>
    Private Const nIncludeIndex As Integer = 0
    Private Const nNameIndex As Integer = 1
    Private Const nDescriptionIndex As Integer = 2
    Private Const nStationStartIndex As Integer = 3
    Private Const nStationEndIndex As Integer = 4
    Private Const nLastIndex As Integer = 4

    Dim g_alignArr() As Object

    ''' <summary>
    ''' Column captions, sized to 7 slots by GetCaptions though only slots 0 to 5 are filled.
    ''' </summary>
    Private sCaptionArr() As String

    ''' <summary>
    ''' Releases the shared Civil 3D references whenever the form closes, whether through Cancel or
    ''' the window's own close box.
    ''' </summary>
    Private Sub frmAlinhamentoHorizontalComplementar_FormClosed(ByVal sender As Object, ByVal e As System.Windows.Forms.FormClosedEventArgs) Handles Me.FormClosed
        Try
            g_oCivilApp = Nothing
            g_oAeccDoc = Nothing
            g_oAeccDb = Nothing
            g_oAlignment = Nothing
        Catch ex As Exception
            MsgBox(ex.Message)
        End Try
    End Sub

    Private Sub frmAlinhamentoHorizontalComplementar_Load(ByVal sender As Object, ByVal e As System.EventArgs) Handles Me.Load
        Try
            ' ChecaHardLock returns an empty string when the check passes; any other text is shown
            ' and the form is shut through the Cancel path before anything else is set up.
            Dim errorString As String = ChecaHardLock()

            If errorString <> "" Then
                MsgBox(errorString)
                CancelButton_Click(sender, e)
                Exit Sub
            End If

            g_sFileName = g_oCivilApp.Path

            Dim oAcadDoc As Document = Autodesk.AutoCAD.ApplicationServices.Core.Application.DocumentManager.MdiActiveDocument
            Dim sDwgName As String

            sDwgName = oAcadDoc.Name
            ' Default report path: getDiretorio applied to the drawing name, followed by a fixed
            ' file name.
            g_reportFileName = getDiretorio(sDwgName) & "RelAlinhamentoHorizontalComplementar.xls"

            ' This sets a default of 50 for feet and 25 otherwise. ExecuteButton_Click refuses to
            ' run when the increment is below 0.01.
            g_staInc = GetDefaultInc()

            ReportFileNameEdit.Text = g_reportFileName

            ProgressBar.Minimum = 0
            ProgressBar.Maximum = 100
            ProgressBar.Visible = False
            progressBarLabel.Visible = False

            ' Captions must be filled before the columns are added, because each Add reads
            ' sCaptionArr by column constant.
            GetCaptions()
            ListView.Columns.Add(sCaptionArr(nIncludeIndex), 40, HorizontalAlignment.Left)
            ListView.Columns.Add(sCaptionArr(nNameIndex), 100, HorizontalAlignment.Left)
            ListView.Columns.Add(sCaptionArr(nDescriptionIndex), 100, HorizontalAlignment.Left)
            ListView.Columns.Add(sCaptionArr(nStationStartIndex), 80, HorizontalAlignment.Left)
            ListView.Columns.Add(sCaptionArr(nStationEndIndex), 80, HorizontalAlignment.Left)
            ListView.Columns.Add(sCaptionArr(nLastIndex + 1), 80, HorizontalAlignment.Left)

            ' The station boxes stay disabled until a row is selected, since their handlers need
            ' g_oAlignment.
            FillGrid()
            StartStaEdit.Enabled = False
            EndStaEdit.Enabled = False

        Catch ex As Exception
            MsgBox(ex.Message)
        End Try
    End Sub

    Private Sub FillGrid()
        If g_oAeccDb.Sites.Count = 0 And g_oAeccDoc.AlignmentsSiteless.Count = 0 Then
            Exit Sub
        End If

        Dim i As Long

        Dim oSite As AeccSite
        Dim oAlign As AeccAlignment

        Dim oItem As ListViewItem

        i = 0
        Dim nAlignTotal As Long

        nAlignTotal = g_oAeccDoc.AlignmentsSiteless.Count
        ' ReDim with upper bound nAlignTotal gives nAlignTotal + 1 slots. The array always ends up
        ' one slot longer than the number of rows.
        ReDim Preserve g_alignArr(nAlignTotal)

        For Each oAlign In g_oAeccDoc.AlignmentsSiteless

            oItem = New ListViewItem()

            ' The new item's own text is left empty so column 0 shows only its checkbox; the
            ' subitems then follow the column constants, giving the name at 1 through the
            ' increment at 5.
            oItem.SubItems.Add(oAlign.Name)
            oItem.SubItems.Add(oAlign.Description)
            oItem.SubItems.Add(formataEstacaExibeAlinhHorizontal(oAlign, oAlign.StartingStation))
            oItem.SubItems.Add(formataEstacaExibeAlinhHorizontal(oAlign, oAlign.EndingStation))
            oItem.SubItems.Add(CStr(oAlign.StationIndexIncrement))

            oItem.Checked = True
            ' Setting CheckBox1 here raises CheckBox1_CheckedChanged the first time its state
            ' changes, which checks every row added so far.
            CheckBox1.Checked = True
            ' g_alignArr is kept in the same order as the ListView rows: siteless alignments
            ' first, then each site's alignments. A row's Index is therefore its alignment's slot,
            ' which both ExecuteButton_Click and ListView_SelectedIndexChanged rely on. Adding
            ' rows in any other order breaks that pairing.
            g_alignArr(i) = oAlign
            i = i + 1
            ListView.Items.Add(oItem)

        Next

        ' Each site grows the array by its alignment count before its rows are added, keeping the
        ' one spare slot left by the first ReDim.
        For Each oSite In g_oAeccDb.Sites
            nAlignTotal = nAlignTotal + oSite.Alignments.Count
            ReDim Preserve g_alignArr(nAlignTotal)

            For Each oAlign In oSite.Alignments

                oItem = New ListViewItem()
                oItem.SubItems.Add(oAlign.Name)
                oItem.SubItems.Add(oAlign.Description)
                oItem.SubItems.Add(formataEstacaExibeAlinhHorizontal(oAlign, oAlign.StartingStation))
                oItem.SubItems.Add(formataEstacaExibeAlinhHorizontal(oAlign, oAlign.EndingStation))
                oItem.SubItems.Add(CStr(oAlign.StationIndexIncrement))

                oItem.Checked = True
                CheckBox1.Checked = True
                g_alignArr(i) = oAlign
                i = i + 1
                ListView.Items.Add(oItem)

            Next

        Next

    End Sub

    Private Sub GetCaptions()
        ReDim sCaptionArr(6)
        sCaptionArr(nIncludeIndex) = "Incluir"
        sCaptionArr(nNameIndex) = "Nome"
        sCaptionArr(nDescriptionIndex) = "Descrição"
        sCaptionArr(nStationStartIndex) = "Estaca Inicial"
        sCaptionArr(nStationEndIndex) = "Estaca Final"
        sCaptionArr(nLastIndex + 1) = "Valor da Estaca"
    End Sub

    'GetDefaultInc is used to calculate a default value for the station
    '  increment, based on a function of the linear units that are
    '  the station equation.
    Private Function GetDefaultInc() As Double

        Dim stationInc As Double
        ' Only the exact text "Feet" from GetUnitStr selects 50; any other unit string gives 25.
        If GetUnitStr() = "Feet" Then
            stationInc = 50
        Else
            stationInc = 25
        End If

        GetDefaultInc = stationInc

    End Function

    'GetRoundedStationVal is used to get the unit-rounded value of
    'a raw station value before presenting the value to the GUI.
    'This helps prevent the GUI from contributing float-to-double
    'converstion errors.
    Private Function GetRoundedStationVal(ByVal rawVal As Double, ByVal oAlignment As AeccAlignment) As Double

        ' Formats the raw value as a display station and parses it back, so the bound has the same
        ' rounding as a value the user typed; the LostFocus handlers compare against this rather
        ' than the raw alignment station.
        GetRoundedStationVal = GetRawStation(formataEstacaExibeAlinhHorizontal(oAlignment, rawVal))

    End Function

    Private Sub HelpButton_Click(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles HelpButton.Click
        Try
            Dim helpFile As String

            helpFile = getReportsHelpFile()

            '	Stations List
            ReportsHH_hWnd = ReportsHtmlHelp(0, helpFile, 15, 5790)

        Catch ex As Exception
            MsgBox(ex.Message)
        End Try
    End Sub

    Private Sub EndStaEdit_KeyPress(ByVal sender As Object, ByVal e As System.Windows.Forms.KeyPressEventArgs) Handles EndStaEdit.KeyPress
        Try
            'Only allow numerics and backspaces to get into NumStaPts
            If ((e.KeyChar <> ChrW(Keys.Back)) And (e.KeyChar < "0"c Or e.KeyChar > "9"c) And _
                (e.KeyChar <> "."c)) And e.KeyChar <> "+" And e.KeyChar <> "-" Then
                ' Backspace, digits, '.', '+' and '-' pass through; any other key beeps, and
                ' printable ones are swallowed while control keys such as Enter or Tab still reach
                ' the box.
                Beep()
                e.Handled = Not Char.IsControl(e.KeyChar)
            End If
        Catch ex As Exception
            MsgBox(ex.Message)
        End Try

    End Sub

    Private Sub EndStaEdit_LostFocus(ByVal sender As Object, ByVal e As System.EventArgs) Handles EndStaEdit.LostFocus
        Try
            Dim newVal As Double
            Dim oSelectedItem As ListViewItem

            If ListView.SelectedItems.Count > 0 Then
                oSelectedItem = ListView.SelectedItems(0)
            End If

            ' Without a selected row there is nothing to validate against, so the box is cleared
            ' instead.
            If (g_oAlignment Is Nothing) Or (oSelectedItem Is Nothing) Then
                EndStaEdit.Text = ""
                Exit Sub
            End If

            Try
                ' Text that cannot be parsed falls back to the previously accepted end station.
                newVal = GetRawStation(EndStaEdit.Text)
            Catch ex As Exception
                MsgBox("Please input right format for station.")
                newVal = g_EndStation
            End Try


            ' The end must lie between the current start and the alignment's rounded ending
            ' station; out of range it resets to the alignment's raw ending station.
            If (newVal > GetRoundedStationVal(g_oAlignment.EndingStation, g_oAlignment)) Or _
            (newVal < g_StartStation) Then
                MsgBox("The EndStation Value is out of range")
                newVal = g_oAlignment.EndingStation
            End If
            g_EndStation = newVal
            ' Writing the formatted value back raises EndStaEdit_TextChanged, which stores it in
            ' the row's end cell that ExecuteButton_Click reads.
            EndStaEdit.Text = formataEstacaExibeAlinhHorizontal(g_oAlignment, newVal)

        Catch ex As Exception
            MsgBox(ex.Message)
        End Try
    End Sub

    Private Sub EndStaEdit_TextChanged(ByVal sender As Object, ByVal e As System.EventArgs) Handles EndStaEdit.TextChanged
        Dim oSelectedItem As ListViewItem
        If ListView.SelectedItems.Count > 0 Then
            oSelectedItem = ListView.SelectedItems(0)
        End If

        If Not oSelectedItem Is Nothing Then
            ' Every keystroke is mirrored into the selected row, so the cell can hold unvalidated
            ' text until LostFocus rewrites it.
            oSelectedItem.SubItems(nStationEndIndex).Text = EndStaEdit.Text
        End If
    End Sub

    Private Sub StartStaEdit_KeyPress(ByVal sender As Object, ByVal e As System.Windows.Forms.KeyPressEventArgs) Handles StartStaEdit.KeyPress
        'Only allow numerics and backspaces to get into NumStaPts
        If ((e.KeyChar <> ChrW(Keys.Back)) And (e.KeyChar < "0"c Or e.KeyChar > "9"c) And _
            (e.KeyChar <> "."c)) And e.KeyChar <> "+" And e.KeyChar <> "-" Then
            Beep()
            ' Same key filter as EndStaEdit_KeyPress.
            e.Handled = Not Char.IsControl(e.KeyChar)
        End If
    End Sub

    Private Sub StartStaEdit_LostFocus(ByVal sender As Object, ByVal e As System.EventArgs) Handles StartStaEdit.LostFocus
        Try
            Dim newVal As Double
            Dim oSelectedItem As ListViewItem

            If ListView.SelectedItems.Count > 0 Then
                oSelectedItem = ListView.SelectedItems(0)
            End If

            If (g_oAlignment Is Nothing) Or (oSelectedItem Is Nothing) Then
                StartStaEdit.Text = ""
                Exit Sub
            End If

            Try
                newVal = GetRawStation(StartStaEdit.Text)
            Catch ex As Exception
                MsgBox("Please input right format for station.")
                newVal = g_StartStation
            End Try

            ' The start must lie between the alignment's rounded starting station and the current
            ' end; out of range it resets to the alignment's raw starting station.
            If (newVal > g_EndStation) Or (newVal < GetRoundedStationVal(g_oAlignment.StartingStation, g_oAlignment)) Then

                MsgBox("The StartStation Value is out of range")
                newVal = g_oAlignment.StartingStation
            End If

            g_StartStation = newVal

            ' Raises StartStaEdit_TextChanged, which copies the formatted text into the row's
            ' start cell.
            StartStaEdit.Text = formataEstacaExibeAlinhHorizontal(g_oAlignment, newVal)
        Catch ex As Exception
            MsgBox(ex.Message)
        End Try
    End Sub

    Private Sub StartStaEdit_TextChanged(ByVal sender As Object, ByVal e As System.EventArgs) Handles StartStaEdit.TextChanged
        Dim oSelectedItem As ListViewItem
        Try
            If ListView.SelectedItems.Count > 0 Then
                oSelectedItem = ListView.SelectedItems(0)
            End If

            If Not oSelectedItem Is Nothing Then
                oSelectedItem.SubItems(nStationStartIndex).Text = StartStaEdit.Text
            End If
        Catch ex As Exception
            MsgBox(ex.Message)
        End Try
    End Sub

    Private Sub Frame3_LostFocus(ByVal sender As Object, ByVal e As System.EventArgs) Handles Frame3.LostFocus

    End Sub

    Private Sub CancelButton_Click(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles CancelButton.Click
        Try
            g_oCivilApp = Nothing
            g_oAeccDoc = Nothing
            g_oAeccDb = Nothing
            g_oAlignment = Nothing
            ' Also reached from the load and execute paths when the lock check fails; the shared
            ' references are cleared before the form closes.
            Me.Close()
            Me.Dispose()
        Catch ex As Exception
            MsgBox(ex.Message)
        End Try
    End Sub

    Private Sub ExecuteButton_Click(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles ExecuteButton.Click
        Try

            Dim errorString As String = ChecaHardLock()

            If errorString <> "" Then
                MsgBox(errorString)
                CancelButton_Click(sender, e)
                Exit Sub
            End If

            If ListView.Items.Count = 0 Then
                Exit Sub
            End If

            If g_staInc < 0.01 Then
                MsgBox("The station increment value is invalid.")
                Exit Sub
            End If

            Dim i As Integer
            Dim nAlign As Integer
            Dim nIncrement As Single
            Dim nChoices As Integer
            Dim oAlign As AeccAlignment
            Dim oItem As ListViewItem
            Dim startSta As Double
            Dim endSta As Double

            ' Counts the checked rows so the progress bar's remaining 90 points can be split
            ' evenly among them.
            nChoices = ListView.Items.Count - 1
            For i = 0 To nChoices

                If ListView.Items(i).Checked = True Then
                    nAlign = nAlign + 1
                End If

            Next

            ' Example: 4 checked rows give 22.5 points per row.
            nIncrement = 90 / nAlign

            progressBarLabel.Enabled = False

            progressBarLabel.Enabled = True
            progressBarLabel.Visible = True
            ProgressBar.Visible = True

            Dim sError As String

            ' The header is written first and must succeed; a non-empty return is an error message
            ' and stops the run before any row is appended.
            sError = WriteReportHeader(g_reportFileName, "ALINHAMENTOHORIZONTALCOMPLEMENTAR", "")

            If sError <> "" Then
                MsgBox(sError)
                Exit Sub
            End If

            ProgressBar.Value = 10

            Dim newRow As Long

            ' Rows are appended from row 4 onward; each append returns the next free row as text.
            newRow = 4

            nChoices = ListView.Items.Count - 1
            For i = 0 To nChoices

                oItem = ListView.Items(i)

                If oItem.Checked = True Then

                    ' The row index selects the alignment from g_alignArr, relying on the order
                    ' FillGrid kept.
                    oAlign = g_alignArr(oItem.Index)

                    If Not oAlign Is Nothing Then

                        ' Stations come from the row's cells, not from g_StartStation and
                        ' g_EndStation, so edits made to any row persist across selections;
                        ' valorEstaca converts the cell text for this alignment.
                        startSta = valorEstaca(oItem.SubItems(3).Text, oAlign)
                        endSta = valorEstaca(oItem.SubItems(4).Text, oAlign)

                        Dim NewValue As String
                        NewValue = AppendReportAlinhamentoHorizontalComplementar(oAlign, startSta, endSta, g_reportFileName, newRow)

                        ' A numeric result becomes the next start row; anything else is treated as
                        ' an error message and ends the run.
                        If IsNumeric(NewValue) Then
                            newRow = Convert.ToInt32(NewValue)
                        Else
                            MsgBox(NewValue)
                            Exit Sub
                        End If

                        ' Value is an Integer, so the Single sum is rounded to even: with 22.5 per
                        ' row it goes 10, 32, 54, 76, 98, and the cap keeps it at or below 100.
                        If ProgressBar.Value + nIncrement > 100 Then
                            ProgressBar.Value = 100
                        Else
                            ProgressBar.Value = ProgressBar.Value + nIncrement
                        End If

                    End If

                End If

                Err.Number = 1

            Next

            ' Forces the bar to 100 regardless of rounding, hides it, and opens the finished file
            ' with OpenFileByDefaultBrowser.
            ProgressBar.Value = 100
            ProgressBar.Visible = False
            progressBarLabel.Visible = False
            OpenFileByDefaultBrowser(g_reportFileName)

        Catch ex As Exception
            MsgBox(ex.Message)
        End Try
    End Sub

    Private Sub ListView_SelectedIndexChanged(ByVal sender As Object, ByVal e As System.EventArgs) _
    Handles ListView.SelectedIndexChanged
        ' With On Error Resume Next, a change that leaves no row selected makes SelectedItems(0)
        ' fail, and each line that reads it is skipped, so the previous alignment stays in place
        ' while the boxes become enabled.
        On Error Resume Next

        StartStaEdit.Enabled = True
        EndStaEdit.Enabled = True

        ' Setting the box text fires the TextChanged handlers, which write the same text back into
        ' this row.
        StartStaEdit.Text = ListView.SelectedItems(0).SubItems(nStationStartIndex).Text
        EndStaEdit.Text = ListView.SelectedItems(0).SubItems(nStationEndIndex).Text

        g_StartStation = GetRawStation(StartStaEdit.Text)
        g_EndStation = GetRawStation(EndStaEdit.Text)

        g_oAlignment = g_alignArr(ListView.SelectedItems(0).Index)

    End Sub

    Private Sub FileSelectionButton_Click(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles FileSelectionButton.Click
        Try
            Dim SaveDialog As New SaveFileDialog
            SaveDialog.DefaultExt = "xls"
            SaveDialog.Title = "Select a XLS File"
            SaveDialog.Filter = "XLS Files|*.XLS"
            SaveDialog.FilterIndex = 1
            SaveDialog.ValidateNames = True
            SaveDialog.FileName = g_reportFileName
            ' The dialog starts at the current report path; when its result is taken, the chosen
            ' path replaces g_reportFileName and is shown in the edit box.
            Dim result As Integer = SaveDialog.ShowDialog()

            If result Then
                g_reportFileName = SaveDialog.FileName
                ReportFileNameEdit.Text = g_reportFileName
            Else
                Exit Sub
            End If
        Catch ex As Exception
            MsgBox(ex.Message)
        End Try
    End Sub

    Private Sub CheckBox1_CheckedChanged(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles CheckBox1.CheckedChanged
        Try
            Dim I As Integer
            ' Sets every row to the box's state; this is also raised when FillGrid first checks
            ' the box.
            If CheckBox1.Checked = True Then
                For I = 0 To ListView.Items.Count - 1
                    ListView.Items(I).Checked = True
                Next
            Else
                For I = 0 To ListView.Items.Count - 1
                    ListView.Items(I).Checked = False
                Next
            End If

        Catch ex As Exception
            MsgBox(ex.Message)
        End Try
    End Sub
End Class
