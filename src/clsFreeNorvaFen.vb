Option Explicit On
Imports System.Web
Imports System.Web.Services
Imports System.Net
''' <summary>
''' Keeps a shared ticket status that a polling timer advances. A background thread checks the
''' stored ticket against the web service. A failed check leads to a dialog, and the application
''' exits unless the status then reads 1.
''' </summary>
Public Class clsFreeNorvaFen
    Private Const sAppID As String = "YOUR_APP_ID"
    Private Const sWebService As String = "www.ticket-service.example"
    ''' <summary>
    ''' This is the time after which the timer starts another check. It starts at the DateTime
    ''' default, so the first tick checks at once, and each successful check moves it 15 minutes
    ''' ahead.
    ''' </summary>
    Private Shared dNextValidate As DateTime
    ''' <summary>
    ''' As used here, 0 means not yet checked, 2 a check running, 1 valid, 3 check failed, 5 dialog
    ''' opened by the timer and 4 dialog opened otherwise. The worker thread writes it and the timer
    ''' reads it.
    ''' </summary>
    Public Shared iTicketStatus As Integer = 0
    Private WithEvents oTimer As Timer
#Region "Property"
    Public Shared Property ProxyServer() As String
        Get
            Dim RegValue As String
            RegValue = GetRegSetting("ProxyServer", "", False)
            Return RegValue
        End Get
        Set(ByVal Value As String)
            SetRegSetting("ProxyServer", Value)
        End Set
    End Property
    Public Shared Property Ticket() As String
        Get
            Dim RegValue As String
            RegValue = GetRegSetting("Ticket", "", False)
            Return RegValue
        End Get
        Set(ByVal Value As String)
            SetRegSetting("Ticket", Value)
        End Set
    End Property
#End Region
#Region "Public Function"
    ''' <summary>
    ''' Returns "OK" only when the ticket passes the local format check and the service reply equals
    ''' the MD5 token computed here from the ticket, the decoded app key and a fresh sync ID. A
    ''' failed format check returns "Invalid" without calling the service. Any exception returns its
    ''' message, which RutinValidasi treats as a failure.
    ''' </summary>
    Public Shared Function TicketWebValidate() As String
        Dim wsTicket As New TicketGen.wsTicket
        Dim oHeader As New TicketGen.OtentikasiHeader
        Dim cToken As New clsToken
        Dim sTicket, sTicketCheckSum, sTiketAppIDKey, sSyncID, sReturn, sProxyServer As String
        Dim iPos As Integer
        Dim sProxyAdd As String
        Dim iProxyPort As Integer
        sTicket = Ticket
        sReturn = "Invalid"
        Try
            If cToken.ValidateTicket(sTicket) = True Then
                sTiketAppIDKey = cToken.EncodeAppIDKey(sAppID)
                sSyncID = cToken.GenerateSyncID
                sTicketCheckSum = cToken.GetToken(sTicket, cToken.DecodeAppIDKey(sTiketAppIDKey), sSyncID)
                wsTicket.Url = "http://www.ticket-service.example/wsTicket.asmx"
                oHeader.Pengguna = "YOUR_USER"
                oHeader.Kunci = "YOUR_PASSWORD"
                wsTicket.Timeout = 45000
                wsTicket.OtentikasiHeaderValue = oHeader
                sProxyServer = ProxyServer
                ' A value such as "proxy:8080" is split at the first colon into host and port
                ' 8080. A non-numeric port makes CInt throw, and the exception message becomes the
                ' returned value.
                If sProxyServer <> "" Then
                    iPos = sProxyServer.IndexOf(":")
                    If iPos >= 0 Then
                        sProxyAdd = sProxyServer.Substring(0, iPos)
                        iProxyPort = CInt(sProxyServer.Substring(iPos + 1))
                        wsTicket.Proxy = New WebProxy(sProxyAdd, iProxyPort)
                    Else
                        wsTicket.Proxy = New WebProxy(sProxyServer)
                    End If
                End If
                sReturn = wsTicket.ValidateTicket(sTicket, sTiketAppIDKey, sSyncID)
                If sReturn = sTicketCheckSum Then
                    sReturn = "OK"
                    dNextValidate = Now.AddMinutes(15)
                Else
                    sReturn = "Invalid"
                End If
            End If
        Catch ex As Exception
            sReturn = ex.Message
        Finally
            cToken = Nothing
            wsTicket.Dispose()
            wsTicket = Nothing
        End Try
        Return sReturn
    End Function
    ''' <summary>
    ''' Status 5 is kept so that a timer-driven call stays distinguishable from status 4. After the
    ''' dialog closes, any status other than 1 closes the application.
    ''' </summary>
    Public Sub TicketValidate()
        If iTicketStatus <> 5 Then
            iTicketStatus = 4
        End If
        FrmTicketValidation.ShowDialog()
        System.Windows.Forms.Application.DoEvents()
        If iTicketStatus <> 1 Then
            Selesai()
        End If
    End Sub
    Private Sub Selesai()
        Application.Exit()
    End Sub
#End Region
#Region "Private Function"
    Public Sub New()
        oTimer = New Timer
        oTimer.Interval = 500
        oTimer.Start()
    End Sub
    Private Sub oTimer_Tick(ByVal sender As Object, ByVal e As System.EventArgs) Handles oTimer.Tick
        Dim thrPanggil As System.Threading.Thread
        ' Stopping the timer keeps ticks from overlapping while a dialog is open, and the timer
        ' restarts at the end. Status 2 matches no branch, so no second thread starts while a
        ' check is still running.
        oTimer.Stop()
        Try
            If Now >= dNextValidate Then
                If iTicketStatus = 0 Then
                    iTicketStatus = 2
                    thrPanggil = New System.Threading.Thread(New System.Threading.ThreadStart(AddressOf RutinValidasi))
                    thrPanggil.Start()
                ElseIf iTicketStatus = 1 Then
                    iTicketStatus = 2
                    thrPanggil = New System.Threading.Thread(New System.Threading.ThreadStart(AddressOf RutinValidasi))
                    thrPanggil.Start()
                ElseIf iTicketStatus = 3 Then
                    iTicketStatus = 5
                    TicketValidate()
                End If
            End If
        Catch ex As Exception

        End Try
        oTimer.Start()
    End Sub
    ''' <summary>
    ''' Runs on its own thread and only records the outcome. The next tick acts on status 3.
    ''' </summary>
    Private Sub RutinValidasi()
        If TicketWebValidate() = "OK" Then
            iTicketStatus = 1
        Else
            iTicketStatus = 3
        End If
    End Sub
#End Region
End Class
