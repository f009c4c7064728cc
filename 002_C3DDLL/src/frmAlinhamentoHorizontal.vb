' Lists every horizontal alignment in the active Civil 3D document, first the siteless ones and
' then those of each site, in a checkable ListView, and writes a report on the checked ones to a
' spreadsheet file. Selecting a row loads its alignment and station range into g_oAlignment,
' g_StartStation and g_EndStation. The two station boxes check edits against that state and copy
' the text back into the row. On Execute, the start and end station text in each checked row is
' parsed back to raw stations and passed to ReportWriter after the report header. The shared
' DLLC3DDLLCommands objects must be set before the form loads, and closing or cancelling clears
' them.
Imports Autodesk.AECC.Interop.Land
Imports Autodesk.AECC.Interop.UiLand
Imports Autodesk.AutoCAD.ApplicationServices
Imports Autodesk.AutoCAD.DatabaseServices
Imports Autodesk.AutoCAD.EditorInput
Imports C3DDLL.C3DDLL
Public Class frmAlinhamentoHorizontal
    ''' <summary>
    ''' Alignment of the selected row, set by ListView_SelectedIndexChanged; the station LostFocus
    ''' handlers do nothing while it is Nothing.
    ''' </summary>
    Private g_oAlignment As AeccAlignment
    Private g_sFileName As String
    ''' <summary>
    ''' Defaults to a fixed file name in the drawing's directory; the file dialog can replace it,
    ''' and Execute writes to whatever it holds.
    ''' </summary>
    Private g_reportFileName As String
    ''' <summary>
    ''' Raw (unformatted) station bounds of the selected row; each LostFocus handler checks its box
    ''' against the other bound.
    ''' </summary>
    Private g_StartStation As Double
    Private g_EndStation As Double 'These variables defined to edit the station value in the GridView as meters value

    'Variables to keep grid columns indexes
    Const nIncludeIndex = 0
    ''' <summary>
    ''' The handlers use the literal subitem indexes 3 and 4, which match nStationStartIndex and
    ''' nStationEndIndex below.
    ''' </summary>
    Const nNameIndex = 1
    Const nDescriptionIndex = 2
    Const nStationStartIndex = 3
    Const nStationEndIndex = 4
    Const nLastIndex = 4
    'Array to keep all alignmet selected in the grid Here
    Private g_alignArr() As Object
    Private sCaptionArr() As String

    Private Sub frmAlinhamentoHorizontal_FormClosed(ByVal sender As Object, ByVal e As System.Windows.Forms.FormClosedEventArgs) Handles Me.FormClosed

        Try
            ' Clears the shared Civil objects so that a later command has to set them again.
            DLLC3DDLLCommands.g_oCivilApp = Nothing
            DLLC3DDLLCommands.g_oAeccDoc = Nothing
            DLLC3DDLLCommands.g_oAeccDb = Nothing
            g_oAlignment = Nothing
        Catch ex As Autodesk.AutoCAD.Runtime.Exception
            MsgBox(ex.Message)
        End Try

    End Sub

    Private Sub frmAlinhamentoHorizontal_Load(ByVal sender As Object, ByVal e As System.EventArgs) Handles MyBase.Load
        Try
            g_sFileName = DLLC3DDLLCommands.g_oCivilApp.Path
            ' The report name is built from the active drawing's path, so a drawing must be open.
            Dim acadApp As Document = Autodesk.AutoCAD.ApplicationServices.Core.Application.DocumentManager.MdiActiveDocument
            Dim sDocname As String = acadApp.Name
            g_reportFileName = Util.getDiretorio(sDocname) & "RelAlinhamentoHorizontal.xls"

            ' The shared default station increment is 50 for feet and 25 for any other unit;
            ' Execute refuses to run if it is below 0.01.
            DataExtractorAlinhamentoHorizontal.g_staInc = GetDefaultInc()
            ReportFileNameEdit.Text = g_reportFileName

            ProgressBar.Minimum = 0
            ProgressBar.Maximum = 100
            ProgressBar.Visible = False
            progressBarLabel.Visible = False

            GetCaptions()

            'To add grid columns with headers.
            ListView.Columns.Add(sCaptionArr(0), 40, HorizontalAlignment.Left)
            ListView.Columns.Add(sCaptionArr(1), 100, HorizontalAlignment.Left)
            ListView.Columns.Add(sCaptionArr(2), 100, HorizontalAlignment.Left)
            ListView.Columns.Add(sCaptionArr(3), 80, HorizontalAlignment.Left)
            ListView.Columns.Add(sCaptionArr(4), 80, HorizontalAlignment.Left)
            ListView.Columns.Add(sCaptionArr(5), 80, HorizontalAlignment.Left)
            'Adding alignmetnt to the grid
            FillGrid()

            ' The station boxes stay disabled until a row is selected.
            StartStaEdit.Enabled = False
            EndStaEdit.Enabled = False

        Catch ex As Autodesk.AutoCAD.Runtime.Exception
            MsgBox(ex.Message)
        End Try
    End Sub
    Private Sub FillGrid()
        Dim iCount As Long
        Dim iRosterIncrement As Long
        Dim oAlignment As AeccAlignment
        Dim oAeccSite As AeccSite
        Dim item As Windows.Forms.ListViewItem

        ' With no sites and no siteless alignments the grid stays empty, and Execute then returns
        ' at once.
        If DLLC3DDLLCommands.g_oAeccDb.Sites.Count = 0 And DLLC3DDLLCommands.g_oAeccDoc.AlignmentsSiteless.Count = 0 Then
            Exit Sub   'There is no site or alignmetns availlable for report
        End If

        iCount = 0
        'Adding the alignments of the Document level
        iRosterIncrement = DLLC3DDLLCommands.g_oAeccDoc.AlignmentsSiteless.Count
        'Increment the array by the number of alignments inside of the site
        ReDim Preserve g_alignArr(iRosterIncrement)

        For Each oAlignment In DLLC3DDLLCommands.g_oAeccDoc.AlignmentsSiteless
            ' A new item already holds an empty subitem 0 under the check box column, so the Adds
            ' below fill subitems 1 to 5.
            item = New Windows.Forms.ListViewItem()
            item.SubItems.Add(oAlignment.Name)
            item.SubItems.Add(oAlignment.Description)
            item.SubItems.Add(Util.formataEstacaExibeAlinhHorizontal(oAlignment, oAlignment.StartingStation))
            item.SubItems.Add(Util.formataEstacaExibeAlinhHorizontal(oAlignment, oAlignment.EndingStation))
            item.SubItems.Add(CStr(oAlignment.StationIndexIncrement))
            item.Checked = True
            ' Checking CheckBox1 fires CheckBox1_CheckedChanged, which checks every row already in
            ' the list.
            Me.CheckBox1.Checked = True
            g_alignArr(iCount) = oAlignment
            iCount = iCount + 1
            ListView.Items.Add(item)
        Next
        'Adding the alignments for each site
        For Each oAeccSite In DLLC3DDLLCommands.g_oAeccDb.Sites
            ' Grows the array by this site's count while keeping the siteless entries, so iCount
            ' keeps running across all sites.
            iRosterIncrement = iRosterIncrement + oAeccSite.Alignments.Count
            'Increment the array by the number of alignments inside of the site
            ReDim Preserve g_alignArr(iRosterIncrement)

            For Each oAlignment In oAeccSite.Alignments
                item = New Windows.Forms.ListViewItem()
                item.SubItems.Add(oAlignment.Name)
                item.SubItems.Add(oAlignment.Description)
                item.SubItems.Add(Util.formataEstacaExibeAlinhHorizontal(oAlignment, oAlignment.StartingStation))
                item.SubItems.Add(Util.formataEstacaExibeAlinhHorizontal(oAlignment, oAlignment.EndingStation))
                item.SubItems.Add(CStr(oAlignment.StationIndexIncrement))
                item.Checked = True
                Me.CheckBox1.Checked = True
                g_alignArr(iCount) = oAlignment
                iCount = iCount + 1
                ListView.Items.Add(item)
            Next
        Next

    End Sub

    Private Sub GetCaptions()
        ' Indexes 0 to 5 hold the six column captions that the Load handler adds, in column order.
        ReDim sCaptionArr(6)

        'set caption order...
        sCaptionArr(0) = "Incluir"
        sCaptionArr(1) = "Nome"
        sCaptionArr(2) = "Descrição"
        sCaptionArr(3) = "Estaca Inicial"
        sCaptionArr(4) = "Estaca Final"
        sCaptionArr(5) = "Valor da Estaca"
    End Sub
    Private Function GetDefaultInc() As Double
        ' Any unit string other than "Feet" gets the metric default.
        Dim currentUnitStr As String = General.GetUnitStr()
        If currentUnitStr = "Feet" Then
            GetDefaultInc = 50
        Else
            GetDefaultInc = 25
        End If
    End Function

    ''' <summary>
    ''' Round-trips a station through the display format so limits compare at the same precision as
    ''' typed text. If the formatter shows two decimals, an ending station of 1234.567 comes back as
    ''' 1234.57, so retyping the shown end value is not rejected as too large.
    ''' </summary>
    Private Function GetRoundedStationVal(ByVal rawVal As Double, ByVal oAlignment As AeccAlignment) As Double
        Dim tempStation As String
        tempStation = Util.formataEstacaExibeAlinhHorizontal(oAlignment, rawVal)
        GetRoundedStationVal = General.GetRawStation(tempStation)
    End Function

    ' Purpose: To show HELP
    Private Sub HelpButton_Click(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles HelpButton.Click
        Try
            ' To show help file
            Const HH_HELP_CONTEXT = 15
            ' Opens the reports help file at a fixed context through the HTML Help call and keeps
            ' the returned window handle in General.ReportsHH_hWnd.
            Dim helpFile As String = General.getReportsHelpFile()
            General.ReportsHH_hWnd = General.ReportsHtmlHelp(0&, helpFile, HH_HELP_CONTEXT, 5790)
        Catch ex As Autodesk.AutoCAD.Runtime.Exception
            MsgBox(ex.Message)
        End Try
    End Sub


    Private Sub EndStaEdit_KeyPress(ByVal sender As Object, ByVal e As System.Windows.Forms.KeyPressEventArgs) Handles EndStaEdit.KeyPress
        Try
            ' Rejected characters beep and are kept out of the box; control keys such as Ctrl+V
            ' still pass, and GetRawStation on LostFocus does the real check.
            If e.KeyChar <> ChrW(Keys.Back) And (e.KeyChar < "0"c Or e.KeyChar > "9"c) And e.KeyChar <> "."c And e.KeyChar <> "+" And e.KeyChar <> "-" Then
                Beep()
                e.Handled = Not Char.IsControl(e.KeyChar)
            End If
        Catch ex As Autodesk.AutoCAD.Runtime.Exception
            MsgBox(ex.Message)
        End Try
    End Sub
    Private Sub EndStaEdit_LostFocus(ByVal sender As Object, ByVal e As System.EventArgs) Handles EndStaEdit.LostFocus
        Try
            Dim stationValue As Double
            Dim item As Windows.Forms.ListViewItem

            ' With nothing selected, item remains Nothing and the box is cleared below.
            If Me.ListView.SelectedItems.Count > 0 Then
                item = Me.ListView.SelectedItems(0)
            End If
            If g_oAlignment Is Nothing Or item Is Nothing Then
                EndStaEdit.Text = ""
                Exit Sub
            End If
            Try
                ' On a parse failure, the previous end value is kept instead of the bad text.
                stationValue = General.GetRawStation(EndStaEdit.Text)
            Catch ex As Autodesk.AutoCAD.Runtime.Exception
                MsgBox("Please input right format for station.")
                stationValue = g_EndStation
            End Try

            ' The end must lie between the current start and the rounded alignment end. If it does
            ' not, it resets to the alignment's own ending station.
            If stationValue > GetRoundedStationVal(g_oAlignment.EndingStation, g_oAlignment) Or stationValue < g_StartStation Then
                MsgBox("The EndStation Value is out of range")
                stationValue = g_oAlignment.EndingStation
            End If

            g_EndStation = stationValue
            ' Reformatting the box fires EndStaEdit_TextChanged, which copies the formatted text
            ' into subitem 4 of the selected row.
            EndStaEdit.Text = Util.formataEstacaExibeAlinhHorizontal(g_oAlignment, stationValue)

        Catch ex As Autodesk.AutoCAD.Runtime.Exception
            MsgBox(ex.Message)
        End Try

    End Sub

    Private Sub EndStaEdit_TextChanged(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles EndStaEdit.TextChanged
        Dim item As Windows.Forms.ListViewItem

        If Me.ListView.SelectedItems.Count > 0 Then
            item = Me.ListView.SelectedItems(0)
        End If
        If Not item Is Nothing Then
            ' Subitem 4 is the end station column that Execute later parses.
            item.SubItems(4).Text = EndStaEdit.Text
        End If
    End Sub
    Private Sub StartStaEdit_KeyPress(ByVal sender As Object, ByVal e As System.Windows.Forms.KeyPressEventArgs) Handles StartStaEdit.KeyPress
        ' Uses the same character filter as EndStaEdit_KeyPress.
        If e.KeyChar <> ChrW(Keys.Back) And (e.KeyChar < "0"c Or e.KeyChar > "9"c) And e.KeyChar <> "."c And e.KeyChar <> "+" And e.KeyChar <> "-" Then
            Beep()
            e.Handled = Not Char.IsControl(e.KeyChar)
        End If
    End Sub

    Private Sub StartStaEdit_LostFocus(ByVal sender As Object, ByVal e As System.EventArgs) Handles StartStaEdit.LostFocus
        Try
            Dim stationValue As Double
            Dim item As Windows.Forms.ListViewItem

            If Me.ListView.SelectedItems.Count > 0 Then
                item = Me.ListView.SelectedItems(0)
            End If
            If g_oAlignment Is Nothing Or item Is Nothing Then
                StartStaEdit.Text = ""
                Exit Sub
            End If
            Try
                ' On a parse failure, the previous start value is kept.
                stationValue = General.GetRawStation(StartStaEdit.Text)
            Catch ex As Autodesk.AutoCAD.Runtime.Exception
                MsgBox("Please input right format for station.")
                stationValue = g_StartStation
            End Try

            ' The start must lie between the rounded alignment start and the current end. If it
            ' does not, it resets to the alignment's own starting station.
            If stationValue > g_EndStation Or stationValue < GetRoundedStationVal(g_oAlignment.StartingStation, g_oAlignment) Then
                MsgBox("The StartStation Value is out of range")
                stationValue = g_oAlignment.StartingStation
            End If

            g_StartStation = stationValue
            ' Fires StartStaEdit_TextChanged, which writes the formatted start into subitem 3 of
            ' the selected row.
            StartStaEdit.Text = Util.formataEstacaExibeAlinhHorizontal(g_oAlignment, stationValue)
        Catch ex As Autodesk.AutoCAD.Runtime.Exception
            MsgBox(ex.Message)
        End Try
    End Sub
    Private Sub StartStaEdit_TextChanged(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles StartStaEdit.TextChanged
        Try
            Dim item As Windows.Forms.ListViewItem

            If Me.ListView.SelectedItems.Count > 0 Then
                item = Me.ListView.SelectedItems(0)
            End If

            If Not item Is Nothing Then
                ' Subitem 3 is the start station column that Execute later parses.
                item.SubItems(3).Text = StartStaEdit.Text
            End If
        Catch ex As Autodesk.AutoCAD.Runtime.Exception
            MsgBox(ex.Message)
        End Try
    End Sub

    Private Sub Frame3_LostFocus(ByVal sender As Object, ByVal e As System.EventArgs) Handles Frame3.LostFocus
    End Sub

    Private Sub CancelButton_Click(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles CancelButton.Click
        Try
            ' Clears the same shared objects as FormClosed before closing the form.
            DLLC3DDLLCommands.g_oCivilApp = Nothing
            DLLC3DDLLCommands.g_oAeccDoc = Nothing
            DLLC3DDLLCommands.g_oAeccDb = Nothing
            g_oAlignment = Nothing
            Me.Close()
            MyBase.Dispose()
        Catch ex As Autodesk.AutoCAD.Runtime.Exception
            MsgBox(ex.Message)
        End Try
    End Sub


    Private Sub ExecuteButton_Click(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles ExecuteButton.Click

        Dim checkHardLock As String
        Dim itemNumberLoop, totalItems As Integer
        Dim progressStep As Single
        Dim aAlignment As AeccAlignment
        Dim StaStart, StaEnd As Double
        Dim item As Windows.Forms.ListViewItem
        'To Generate the XML report
        Dim initialXMLLine As String
        Dim generatedLine As Long
        Dim returnedValue As String

        Try
            ' A non-empty result is a message to show, and the form then closes through the cancel
            ' path.
            checkHardLock = Util.ChecaHardLock()
            If Not (checkHardLock = "") Then
                MsgBox(checkHardLock)
                CancelButton_Click(sender, e)
                Exit Sub
            End If
            If ListView.Items.Count = 0 Then Exit Sub

            If DataExtractorAlinhamentoHorizontal.g_staInc < 0.01 Then
                MsgBox("The station increment value is invalid.")
                Exit Sub
            End If

            'to count number of alignments checked(selected)
            For itemNumberLoop = 0 To (ListView.Items.Count - 1)
                If ListView.Items(itemNumberLoop).Checked = True Then
                    totalItems = totalItems + 1
                End If
            Next

            ' After the header the bar spans 10 to 100, shared equally among the checked rows.
            ' With 4 checked, each step is 22.5; because Value is an integer, each sum is rounded,
            ' and the cap below keeps it at 100 or less.
            progressStep = 90 / totalItems
            progressBarLabel.Enabled = False
            progressBarLabel.Enabled = True
            progressBarLabel.Visible = True
            ProgressBar.Visible = True

            'To initiate the XML report generation
            initialXMLLine = ReportWriter.WriteReportHeader(g_reportFileName, "ALINHAMENTOHORIZONTAL", "")

            If Not (initialXMLLine = "") Then
                MsgBox(initialXMLLine)
                Exit Sub
            Else
                ProgressBar.Value = 10
                ' Line number where the first alignment block starts; each append returns the next
                ' one.
                generatedLine = 4 'initial value
            End If

            'APPEND the alignment data lines to the file
            For itemNumberLoop = 0 To (ListView.Items.Count - 1)
                item = ListView.Items(itemNumberLoop)
                If item.Checked = True Then
                    ' Rows line up with g_alignArr by index, as set up in FillGrid.
                    aAlignment = g_alignArr(item.Index)
                    If Not (aAlignment Is Nothing) Then
                        ' Stations come from the row text, so edits made in the station boxes,
                        ' which were copied into the row, are the ones used.
                        StaStart = General.GetRawStation(item.SubItems(3).Text)
                        StaEnd = General.GetRawStation(item.SubItems(4).Text)

                        'To generate the line
                        returnedValue = ReportWriter.AppendReportAlinhamentoHorizontal(aAlignment, StaStart, StaEnd, g_reportFileName, generatedLine)
                        ' A numeric reply is the next line number; any other reply is an error
                        ' message and ends the run with the bar still shown.
                        If IsNumeric(returnedValue) Then
                            generatedLine = Convert.ToInt32(returnedValue)
                        Else
                            MsgBox(returnedValue)
                            Exit Sub
                        End If

                        If ProgressBar.Value + progressStep > 100 Then
                            ProgressBar.Value = 100
                        Else
                            ProgressBar.Value = ProgressBar.Value + progressStep
                        End If
                    End If
                End If
                Err.Number = 1
            Next

            'Terminate the progress bar
            ProgressBar.Value = 100
            ProgressBar.Visible = False
            progressBarLabel.Visible = False

            ' Opens the finished report with the program registered for its file type.
            General.OpenFileByDefaultBrowser(g_reportFileName)

        Catch ex As Autodesk.AutoCAD.Runtime.Exception
            MsgBox(ex.Message)
        End Try

    End Sub

    Private Sub ListView_SelectedIndexChanged(ByVal sender As Object, ByVal e As System.EventArgs) Handles ListView.SelectedIndexChanged
        ' Clearing the selection also raises this event; SelectedItems(0) then fails, and Resume
        ' Next skips each statement that errors.
        On Error Resume Next
        StartStaEdit.Enabled = True
        EndStaEdit.Enabled = True

        ' Setting the box texts fires the TextChanged handlers, which write the same text back
        ' into the row.
        StartStaEdit.Text = ListView.SelectedItems(0).SubItems(3).Text
        EndStaEdit.Text = ListView.SelectedItems(0).SubItems(4).Text
        'Storing the selected values as Double ones to cempare with the new inputed values in the station edition 
        g_StartStation = General.GetRawStation(StartStaEdit.Text)
        g_EndStation = General.GetRawStation(EndStaEdit.Text)
        g_oAlignment = g_alignArr(ListView.SelectedItems(0).Index)
    End Sub


    Private Sub FileSelectionButton_Click(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles FileSelectionButton.Click
        Try
            ' The suggested name is the current report path; the chosen name replaces it and is
            ' shown in ReportFileNameEdit.
            Dim fileDialog As New System.Windows.Forms.SaveFileDialog
            fileDialog.DefaultExt = "xls"
            fileDialog.Title = "Select a XLS File"
            fileDialog.Filter = "XLS Files|*.XLS"
            fileDialog.FilterIndex = 1
            fileDialog.ValidateNames = True
            fileDialog.FileName = g_reportFileName
            If fileDialog.ShowDialog() <> DialogResult.None Then
                g_reportFileName = fileDialog.FileName
                ReportFileNameEdit.Text = g_reportFileName
            Else
                Exit Sub
            End If

        Catch ex As Autodesk.AutoCAD.Runtime.Exception
            MsgBox(ex.Message)
        End Try

    End Sub

    Private Sub CheckBox1_CheckedChanged(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles CheckBox1.CheckedChanged
        Dim itemNumberLoop As Integer
        Try
            ' Sets every row's check to match the "all" box, so unticking it unchecks everything,
            ' including rows checked one at a time.
            If Me.CheckBox1.Checked = True Then
                For itemNumberLoop = 0 To (ListView.Items.Count - 1)
                    ListView.Items(itemNumberLoop).Checked = True
                Next

            Else
                For itemNumberLoop = 0 To (ListView.Items.Count - 1)
                    ListView.Items(itemNumberLoop).Checked = False
                Next
            End If

        Catch ex As Autodesk.AutoCAD.Runtime.Exception
            MsgBox(ex.Message)
        End Try
    End Sub


End Class
