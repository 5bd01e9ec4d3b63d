' Downloads daily stock archives for a chosen date range and turns each trading day into a
' comma-separated text file. The button handler checks the form, saves settings with SetRegSetting
' and passes the dates and target folder to a BackgroundWorker. The worker steps from the end of
' the range back to its start and calls CekdanSedot for each weekday. CekdanSedot fills a temp
' cache with two DBF tables per day, and MentahToASCIIText then joins them into the output file.
' Progress and completion events update the status bar, and ProsesGoEnd returns the controls to
' idle after a failed check or when the worker ends.
Imports System.ComponentModel
Imports Microsoft.VisualBasic
Imports System.Data
Imports System.IO
Imports System.Net
Imports System.Data.OleDb


Public Class FrmUtama

    ''' <summary>
    ''' Created with the form and released in FormClosing; here it is used only by the ticket menu
    ''' item.
    ''' </summary>
    Private oFreeNorvaFen As New clsFreeNorvaFen

    Private Sub FrmUtama_FormClosing(ByVal sender As Object, ByVal e As System.Windows.Forms.FormClosingEventArgs) Handles Me.FormClosing
        oFreeNorvaFen = Nothing
        ' Application.Exit closes every form again, this one too: Mono has no guard against the loop.
        If e.CloseReason <> CloseReason.ApplicationExitCall Then Application.Exit()
    End Sub

    Private Sub FrmUtama_Load(ByVal sender As Object, ByVal e As System.EventArgs) Handles MyBase.Load
        ToolStripStatusLabel1.Text = "Ready"
        Me.Text = My.Application.Info.ProductName & " V" & My.Application.Info.Version.Major & "." & My.Application.Info.Version.Minor & "." & My.Application.Info.Version.Build

        ' The pickers cannot go past the latest weekday: on Saturday both the range start and end
        ' become Friday, and on Sunday they go back two days to Friday.
        Dim tTglBEI As DateTime = DateTime.Today
        If tTglBEI.DayOfWeek = DayOfWeek.Saturday Then
            tTglBEI = tTglBEI.AddDays(-1)
        ElseIf tTglBEI.DayOfWeek = DayOfWeek.Sunday Then
            tTglBEI = tTglBEI.AddDays(-2)
        End If
        DTPDari.MaxDate = tTglBEI
        DTPDari.Value = tTglBEI
        DTPHingga.MaxDate = tTglBEI
        DTPHingga.Value = tTglBEI

        ' Stored settings are read back as strings; the "false" default becomes the Boolean for
        ' the check box through the usual VB string conversion.
        TbWebTimeout.Text = GetRegSetting("BEIWebTimeOut", "180", False)
        CkJKSuffix.Checked = GetRegSetting("BEIAddJKSuffix", "false", False)
        TbTargetFolder.Text = GetRegSetting("BEIDownloaderTargetFolder", "", False)

    End Sub

    Private Sub ExitToolStripMenuItem_Click(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles ExitToolStripMenuItem.Click
        Me.Close()
    End Sub

    Private Sub RenewTicketToolStripMenuItem_Click(sender As Object, e As EventArgs) Handles RenewTicketToolStripMenuItem.Click
        oFreeNorvaFen.TicketValidate()

    End Sub

    Private Sub AboutToolStripMenuItem_Click(sender As Object, e As EventArgs) Handles AboutToolStripMenuItem.Click
        FrmAbout.ShowDialog()
        FrmAbout.Dispose()

    End Sub

    ''' <summary>
    ''' The same button starts and stops a run, and its caption decides which. Inputs are locked
    ''' first, so every failed check below must end in ProsesGoEnd to unlock them.
    ''' </summary>
    Private Sub BtGo_Click(ByVal sender As Object, ByVal e As System.EventArgs) Handles BtGo.Click
        Dim bSukses As Boolean = True

        BtGo.Enabled = False
        BtTargetFolder.Enabled = False
        TbWebTimeout.Enabled = False
        CkJKSuffix.Enabled = False
        TbTargetFolder.Enabled = False
        DTPDari.Enabled = False
        DTPHingga.Enabled = False

        If BtGo.Text = "&Download" Then
            BtGo.Text = "&Stop"

            'Cek nilai DTPDari.value <= DTPHingga.value
            If bSukses Then
                If DTPDari.Value > DTPHingga.Value Then
                    bSukses = False
                    TampilError("Tanggal tidak valid. Proses download dihentikan.")
                End If
            End If

            If bSukses Then
                Try
                    Dim nTimeOut As Integer = CInt(TbWebTimeout.Text)
                    ' Both bounds are excluded, so the timeout must be 6 to 9999. Text that is not
                    ' a number makes CInt throw, and the Catch gives the same message. Settings
                    ' are saved only after this check passes.
                    If nTimeOut > 5 And nTimeOut < 10000 Then
                        SetRegSetting("BEIWebTimeOut", nTimeOut.ToString)
                        SetRegSetting("BEIAddJKSuffix", CkJKSuffix.Checked.ToString)
                    Else
                        TampilError("Invalid Timeout value!")
                        bSukses = False
                    End If
                Catch ex As Exception
                    TampilError("Invalid Timeout value!")
                    bSukses = False
                End Try
            End If

            If bSukses Then
                If Directory.Exists(TbTargetFolder.Text.Trim) = True Then
                    SetRegSetting("BEIDownloaderTargetFolder", TbTargetFolder.Text.Trim)
                Else
                    bSukses = False
                    TampilError("Download folder tidak valid. Proses download dihentikan.")
                End If
            End If

            If bSukses Then
                If DateTime.Today.DayOfWeek = DayOfWeek.Saturday Or DateTime.Today.DayOfWeek = DayOfWeek.Sunday Then
                    ' On weekend days the user must answer Yes, or the run stops before the worker
                    ' starts.
                    If TampilConfirm("Server BEI pada hari libur mungkin DIMATIKAN sehingga proses download bisa gagal.   " & vbCrLf & "Anda bisa mencobanya lagi pada hari kerja mendatang." & vbCrLf & "Apakah Anda masih ingin melanjutkan?") <> MsgBoxResult.Yes Then
                        bSukses = False
                    End If
                ElseIf DateTime.Today.DayOfWeek = DayOfWeek.Monday And DateTime.Now.Hour < 8 Then
                    If TampilConfirm("Server BEI pada hari libur mungkin DIMATIKAN sehingga proses download bisa gagal.   " & vbCrLf & "Apakah Anda masih ingin melanjutkan?") <> MsgBoxResult.Yes Then
                        bSukses = False
                    End If

                End If
            End If

            If bSukses Then
                ' The array order (start, end, folder) must match the e.Argument indexes read in
                ' DoWork. Only the button is unlocked again so it can act as Stop.
                BackgroundWorker1.RunWorkerAsync(New Object() {DTPDari.Value, DTPHingga.Value, TbTargetFolder.Text.Trim})
                BtGo.Enabled = True
                BtGo.Focus()
            Else
                ProsesGoEnd()
            End If

        Else
            ' CancelAsync only sets a flag, which the worker checks after each date, so the
            ' current day still finishes. The other controls stay locked until RunWorkerCompleted
            ' calls ProsesGoEnd.
            BackgroundWorker1.CancelAsync()
            BtGo.Text = "&Download"
        End If
    End Sub

    Private Sub BackgroundWorker1_DoWork(ByVal sender As Object, ByVal e As System.ComponentModel.DoWorkEventArgs) Handles BackgroundWorker1.DoWork
        Dim worker As BackgroundWorker = CType(sender, BackgroundWorker)

        Dim dTglAwal As DateTime = e.Argument(0)
        Dim dTglAkhir As DateTime = e.Argument(1)
        Dim sTargetFolder As String = e.Argument(2)
        Dim nProgress As Integer

        worker.ReportProgress(0, "Start Downloading...")

        If Not sTargetFolder.EndsWith("\") Then
            sTargetFolder = sTargetFolder & "\"
        End If

        Dim dTglTrans As DateTime = dTglAkhir
        ' Dates go from newest to oldest, with both ends included.
        Do Until dTglTrans < dTglAwal

            ' A day is processed only if it is a weekday and its data should exist. Before 16:00
            ' the last allowed day is yesterday, from 16:00 on it is today, so a Wednesday run at
            ' 15:00 skips Wednesday.
            If dTglTrans <= IIf(DateTime.Now.Hour < 16, DateAdd(DateInterval.Day, -1, DateTime.Today), Today) And _
                dTglTrans.DayOfWeek <> DayOfWeek.Saturday And dTglTrans.DayOfWeek <> DayOfWeek.Sunday Then

                ' The percentage shows how many days from the end have been covered. For a 10-day
                ' range, a date 3 days before the end gives 100*3/10 = 30. A one-day range leaves
                ' it at 0.
                If DateDiff(DateInterval.Day, dTglAwal, dTglAkhir) > 0 Then
                    nProgress = (100 * DateDiff(DateInterval.Day, dTglTrans, dTglAkhir)) / DateDiff(DateInterval.Day, dTglAwal, dTglAkhir)
                End If

                worker.ReportProgress(nProgress, "Downloading data BEI tanggal " & dTglTrans.ToString("yyyy/MM/dd") & " ...")
                ' An exception thrown in CekdanSedot ends DoWork, and the BackgroundWorker passes
                ' it to RunWorkerCompleted as e.Error.
                CekdanSedot(worker, dTglTrans, sTargetFolder)
            End If

            dTglTrans = DateAdd(DateInterval.Day, -1, dTglTrans)
            ' Checked after the date has been processed, so a Stop takes effect between days.
            If worker.CancellationPending Then
                e.Cancel = True
                Exit Do
            End If
        Loop

        If Not worker.CancellationPending Then
            worker.ReportProgress(100, "Download finish")
        End If

    End Sub


    ''' <summary>
    ''' Runs on the UI thread, so it may update the status bar directly.
    ''' </summary>
    Private Sub BackgroundWorker1_ProgressChanged(ByVal sender As Object, ByVal e As System.ComponentModel.ProgressChangedEventArgs) Handles BackgroundWorker1.ProgressChanged
        ToolStripStatusLabel1.Text = e.UserState
        ToolStripProgressBar1.Value = e.ProgressPercentage

    End Sub


    ''' <summary>
    ''' Runs after normal completion, cancellation and an error, returns the form to idle and shows
    ''' the error.
    ''' </summary>
    Private Sub BackgroundWorker1_RunWorkerCompleted(ByVal sender As Object, ByVal e As System.ComponentModel.RunWorkerCompletedEventArgs) Handles BackgroundWorker1.RunWorkerCompleted
        ProsesGoEnd()
        ToolStripStatusLabel1.Text = "Ready"
        If e.Error IsNot Nothing Then TampilError(e.Error.Message)
    End Sub


    ''' <summary>
    ''' Gets both DBF tables for one date into the cache, then converts them. A file already in the
    ''' cache is not downloaded again. A 404 for either file ends the method with no output for that
    ''' date. Any other non-OK status stops the loop and skips conversion without an error. Only a
    ''' failed conversion throws, which stops the whole run.
    ''' </summary>
    Private Sub CekdanSedot(ByVal worker As System.ComponentModel.BackgroundWorker, ByVal dTglTrans As DateTime, ByVal sTargetFolder As String)
        Dim bExist As Boolean
        Dim bIsPastMonth As Boolean
        Dim bSukses As Boolean
        Dim nCase As Integer
        Dim sTargetZipFullPath As String
        Dim sTargetZipFileName As String
        Dim sURLPath As String
        Dim sURLFile As String
        Dim sDownloadedFilePath As String
        Dim oWebDL As clsWebDownload

        ' The cache is kept between runs and split into one subfolder per year. That year folder
        ' also serves as the dBASE data source in MentahToASCIIText.
        Dim sTempBEIMentahFolder As String = My.Computer.FileSystem.SpecialDirectories.Temp & "\BEICacheFolder"
        Dim sYear As String
        Dim sMonthDay As String

        sURLPath = GetRegSetting("BEIDownloadURL", "http://202.155.2.90/download_data/daily/", False)

        ' True for older months, whose archives sit under a per-year subfolder. On the 5th, a date
        ' in the previous month gives 1, not > 1, so no subfolder is used. On the 15th the same
        ' date gives True.
        If DateTime.Today.Day < 10 Then
            bIsPastMonth = DateDiff(DateInterval.Month, dTglTrans, DateTime.Today) > 1
        Else
            bIsPastMonth = DateDiff(DateInterval.Month, dTglTrans, DateTime.Today) > 0
        End If

        sYear = dTglTrans.ToString("yyyy")
        sMonthDay = dTglTrans.ToString("yyMMdd")

        If Not Directory.Exists(sTempBEIMentahFolder) Then
            Directory.CreateDirectory(sTempBEIMentahFolder)
        End If

        If Not Directory.Exists(sTempBEIMentahFolder & "\" & sYear) Then
            Directory.CreateDirectory(sTempBEIMentahFolder & "\" & sYear)
        End If

        nCase = 1
        Do
            ' Case 1 gets the SO table (it has STK_FIRST) and case 2 the SS table; the conversion
            ' query needs both.
            Select Case nCase
                Case 1
                    sTargetZipFileName = "SO" & sMonthDay & ".DBF"
                    sTargetZipFullPath = sTempBEIMentahFolder & "\" & sYear
                    ' For older months a per-year folder is added to the remote path; the local
                    ' file name stays the same either way.
                    sURLFile = sURLPath & "Stock_First_Trx" & IIf(bIsPastMonth, "/SO" & sYear, "") & "/" & "SO" & sMonthDay & ".ZIP"

                Case 2
                    sTargetZipFileName = "SS" & sMonthDay & ".DBF"
                    sTargetZipFullPath = sTempBEIMentahFolder & "\" & sYear
                    sURLFile = sURLPath & "Stock_Summary" & IIf(bIsPastMonth, "/SS" & sYear, "") & "/" & "SS" & sMonthDay & ".ZIP"
            End Select

            bExist = File.Exists(sTargetZipFullPath & "\" & sTargetZipFileName)
            If bExist Then
                bSukses = True
            Else
                oWebDL = New clsWebDownload()
                oWebDL.URIAddress = sURLFile
                oWebDL.HTTPRequestTimeOut = CInt(TbWebTimeout.Text)
                oWebDL.GoDownload(worker)

                If oWebDL.StatusCode = HttpStatusCode.NotFound Then
                    Exit Sub
                ElseIf oWebDL.StatusCode = HttpStatusCode.OK Then
                    sDownloadedFilePath = oWebDL.FilePath
                    If nCase < 3 Then
                        ' The Boolean result decides whether the loop moves on to the next table.
                        bSukses = MdlZip.ExtractFile(sDownloadedFilePath, sTargetZipFileName, sTargetZipFullPath)
                    Else
                        IO.File.Move(sDownloadedFilePath, sTargetZipFullPath & "\" & sTargetZipFileName)
                    End If
                Else
                    bSukses = False
                End If
            End If
            If Not bSukses Then
                Exit Do
            End If
            nCase = nCase + 1
        Loop Until nCase > 2

        If bSukses Then
            bSukses = MentahToASCIIText(dTglTrans, sTempBEIMentahFolder, sTargetFolder)
            If Not bSukses Then
                Throw New Exception("Konversi data BEI tanggal " & dTglTrans.ToString("yyyy/MM/dd") & " gagal. Proses download dihentikan.")
            End If
        End If

    End Sub


    ''' <summary>
    ''' Writes MS&lt;yyMMdd&gt;.TXT in the target folder with a header line and one line per row of
    ''' the SS table. On Error sends any failure to the handler at the end, so the caller only sees
    ''' False.
    ''' </summary>
    Private Function MentahToASCIIText(ByVal dTglTrans As DateTime, ByVal sBEICacheFolder As String, ByVal sASCIITextFolder As String) As Boolean
        MentahToASCIIText = False
        On Error GoTo Err_MentahToASCIIText
        Dim sYear As String
        Dim sYYMMDD As String
        Dim sTargetTXT As String
        Dim dsSaham As DataSet
        Dim drSaham As DataRow
        Dim sSQL, sTicker, sTextBuff As String
        Dim nOpen, nPrev, nClose, nAmount, nVol, nHigh, nLow As Long
        Dim dtTrans As DateTime
        Dim dataAdapter As OleDbDataAdapter
        Dim connection As OleDbConnection


        sYear = dTglTrans.ToString("yyyy")
        sYYMMDD = dTglTrans.ToString("yyMMdd")

        If Not Directory.Exists(sASCIITextFolder) Then
            Directory.CreateDirectory(sASCIITextFolder)
        End If

        sTargetTXT = sASCIITextFolder & "\MS" & sYYMMDD & ".TXT"
        ' The file is always rebuilt, because every line is added with AppendAllText and old
        ' content would stay.
        If File.Exists(sTargetTXT) Then
            File.Delete(sTargetTXT)
        End If

        sTextBuff = "<date>,<ticker>,<open>,<high>,<low>,<close>,<volume>" & vbCrLf
        File.AppendAllText(sTargetTXT, sTextBuff)

        connection = New OleDbConnection()
        ' With the Jet dBASE driver the folder is the database, and each DBF file name without its
        ' extension is a table name.
        connection.ConnectionString = "Provider=Microsoft.Jet.OLEDB.4.0;Data Source=" & sBEICacheFolder & "\" & sYear & ";Extended Properties=DBASE III;"
        ' The LEFT OUTER JOIN keeps every SS row, even when SO has no matching code; then
        ' STK_FIRST is DBNull.
        sSQL = "SELECT A.STK_DATE, A.STK_CODE, A.STK_PREV, A.STK_HIGH, A.STK_LOW, A.STK_CLOS, A.STK_VOLM, A.STK_AMNT, B.STK_FIRST FROM SS" & sYYMMDD & " A LEFT OUTER JOIN SO" & sYYMMDD & " B ON A.STK_CODE = B.STK_CODE "

        dataAdapter = New OleDbDataAdapter(sSQL, connection)
        dsSaham = New DataSet()
        dataAdapter.Fill(dsSaham)
        ' Set after Fill, so a duplicate code throws here. The error handler then returns False
        ' and the caller stops the run.
        dsSaham.Tables(0).Columns("STK_CODE").Unique = True
        For Each drSaham In dsSaham.Tables(0).Rows
            dtTrans = CDate(drSaham.Item("STK_DATE"))
            sTicker = CStr(drSaham.Item("STK_CODE")) & IIf(CkJKSuffix.Checked, ".JK", "")
            nVol = CLng(drSaham.Item("STK_VOLM"))
            nPrev = CLng(drSaham.Item("STK_PREV"))
            nClose = CLng(drSaham.Item("STK_CLOS"))
            nAmount = CLng(drSaham.Item("STK_AMNT"))
            ' With no first-trade value, open, high and low all take the previous price, giving a
            ' flat bar with only the close moving.
            If drSaham.Item("STK_FIRST") Is System.DBNull.Value Then
                nOpen = nPrev
                nHigh = nPrev
                nLow = nPrev
            Else
                nOpen = CLng(drSaham.Item("STK_FIRST"))
                nHigh = CLng(drSaham.Item("STK_HIGH"))
                nLow = CLng(drSaham.Item("STK_LOW"))
            End If

            ' Line layout is date (MM/dd/yyyy), ticker with ".JK" added when the box is checked,
            ' then open, high, low, close and volume, matching the header.
            sTextBuff = dtTrans.ToString("MM/dd/yyyy") & "," & sTicker & "," & nOpen & "," & nHigh & "," & nLow & "," & nClose & "," & nVol & vbCrLf
            File.AppendAllText(sTargetTXT, sTextBuff)
        Next

        connection.Close()
        connection.Dispose()

        ' Phew ! done
        MentahToASCIIText = True

Exit_MentahToASCIIText:
        Exit Function
Err_MentahToASCIIText:
        MentahToASCIIText = False
        Resume Exit_MentahToASCIIText

    End Function

    ''' <summary>
    ''' The single place that unlocks the inputs and resets the caption to Download. Both failed
    ''' checks in BtGo_Click and RunWorkerCompleted call it.
    ''' </summary>
    Private Sub ProsesGoEnd()
        BtTargetFolder.Enabled = True
        TbWebTimeout.Enabled = True
        CkJKSuffix.Enabled = True
        TbTargetFolder.Enabled = True
        DTPDari.Enabled = True
        DTPHingga.Enabled = True

        BtGo.Enabled = True
        BtGo.Text = "&Download"
        BtGo.Focus()

    End Sub


    Private Sub BtTargetFolder_Click(sender As Object, e As EventArgs) Handles BtTargetFolder.Click
        Try
            ' The dialog starts from the current text. If the user cancels, SelectedPath keeps
            ' that value, so the text box stays the same.
            FolderBrowserDialog1.SelectedPath = TbTargetFolder.Text
            FolderBrowserDialog1.ShowDialog()
            TbTargetFolder.Text = FolderBrowserDialog1.SelectedPath
        Catch ex As Exception
            TampilError(Err.Description)
        End Try

    End Sub

End Class
