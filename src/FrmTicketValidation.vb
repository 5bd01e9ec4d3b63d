' Collects a ticket number and proxy setting, checks them through
' clsFreeNorvaFen.TicketWebValidate on a background thread, and reacts to the result on the form.
' The OK handler starts ValidateMyTicket and then polls the shared iValidationStatus field, which
' stays 0 until the worker writes a code from 1 to 5. Loading the form hides FrmUtama and prefills
' both boxes from clsFreeNorvaFen, and closing it shows FrmUtama again.
Imports System.Threading

Public Class FrmTicketValidation

#Region "Global Variables"
    Dim oThread As Thread
    ''' <summary>
    ''' 0 means a validation is still running; the worker sets 1 to 5 from the reply of
    ''' TicketWebValidate.
    ''' </summary>
    Dim iValidationStatus As Integer
    ''' <summary>
    ''' Message shown when the status is 5.
    ''' </summary>
    Dim sErrorValid As String
#End Region

#Region "Form Special Manipulation"
    Private Sub BtCancel_Click(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles BtCancel.Click
        If (TampilConfirm("Anda yakin akan keluar?") = MsgBoxResult.Yes) Then
            Me.Close()
        End If


    End Sub
#End Region

#Region "Subs"
    Private Sub BtOK_Click(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles BtOK.Click
        Dim iStatus As Integer

        TbTiket.Enabled = False
        TbProxy.Enabled = False
        BtOK.Enabled = False
        Me.Cursor = Cursors.WaitCursor
        ' Reset before starting the worker so the wait loop below blocks until this run reports.
        iValidationStatus = 0

        oThread = New Thread(AddressOf ValidateMyTicket) 'make backgroundthread
        oThread.Start()

        ' Checks every 100 ms and exits only after the worker writes a nonzero status.
        While iValidationStatus = 0
            Application.DoEvents() 'so i can close the form while looping (User clicks the 'X')
            Thread.Sleep(100)
        End While

        iStatus = iValidationStatus

        If iStatus = 1 Then
            ' Records success in the shared clsFreeNorvaFen state before closing.
            clsFreeNorvaFen.iTicketStatus = 1
            Me.Close()
        ElseIf iStatus = 2 Then
            TampilError("Nomor Tiket yang Anda masukkan tidak valid.")
        ElseIf iStatus = 3 Then
            TampilError("Aplikasi ini sudah out of date dan tidak bisa digunakan lagi.")
            Me.Close()
        ElseIf iStatus = 4 Then
            TampilError("Server validasi tiket sedang dalam pemeliharaan.")
        Else
            TampilError(sErrorValid)
        End If

        oThread = Nothing

        TbTiket.Enabled = True
        TbProxy.Enabled = True
        BtOK.Enabled = True
        TbTiket.SelectAll()
        TbTiket.Focus()
        Me.Cursor = Cursors.Default
    End Sub
    Private Sub FrmTicketValidation_FormClosing(ByVal sender As Object, ByVal e As System.Windows.Forms.FormClosingEventArgs) Handles Me.FormClosing
        ' A validation still running when the form closes is aborted.
        If Not (oThread Is Nothing) Then
            oThread.Abort()
            oThread = Nothing
        End If


        FrmUtama.Visible = True
        Me.Dispose()
    End Sub

    Private Sub FrmTicketValidation_Load(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles MyBase.Load
        FrmUtama.Visible = False
        ' Status 5 held in clsFreeNorvaFen selects the expired wording.
        If clsFreeNorvaFen.iTicketStatus = 5 Then 'Tiket Expired
            LbMessage.Text = "Tiket sudah kadaluwarsa, silahkan masukkan nomor tiket yang baru:"
        Else
            LbMessage.Text = "Silahkan masukkan nomor tiket Anda:"
        End If

        TbTiket.Text = clsFreeNorvaFen.Ticket
        TbProxy.Text = clsFreeNorvaFen.ProxyServer
    End Sub
    Private Sub ValidateMyTicket()
        Dim iStatus As Integer
        Dim sTicket As String
        Dim sProxy As String
        Dim sValid As String

        sTicket = TbTiket.Text.Trim
        sProxy = TbProxy.Text.Trim

        sErrorValid = ""

        clsFreeNorvaFen.Ticket = sTicket
        clsFreeNorvaFen.ProxyServer = sProxy
        sValid = clsFreeNorvaFen.TicketWebValidate()
        ' "OK" maps to 1, "Invalid" to 2, "Expired" to 3 and "Error" to 4; any other reply maps to
        ' 5 and becomes the message, or "Unknown Error." when it is empty.
        If sValid = "OK" Then
            iStatus = 1
        ElseIf sValid = "Invalid" Then
            iStatus = 2
        ElseIf sValid = "Expired" Then
            iStatus = 3
        ElseIf sValid = "Error" Then
            iStatus = 4
        Else
            iStatus = 5
            If sValid <> "" Then
                sErrorValid = sValid
            Else
                sErrorValid = "Unknown Error."
            End If

        End If


        ' Set last, after sErrorValid, so the waiting loop never sees status 5 before its message
        ' exists.
        iValidationStatus = iStatus
    End Sub

#End Region

End Class
