Option Explicit On
Imports System.IO
Imports System.Net
''' <summary>
''' Downloads one URI to a temporary file while running on a BackgroundWorker. It exposes the HTTP
''' status and, on success, the file path.
''' </summary>
Public Class clsWebDownload
    Private MyURI As String
    Private MyFilePath As String
    Private MyHTTPStatusCode As HttpStatusCode
    Private MyHTTPRequestTimeOut As Integer

    Public Property URIAddress() As String
        Get
            Return MyURI
        End Get
        Set(ByVal Value As String)
            MyURI = Value
        End Set
    End Property
    Public Property HTTPRequestTimeOut() As Integer
        Get
            Return MyHTTPRequestTimeOut
        End Get
        Set(ByVal Value As Integer)
            MyHTTPRequestTimeOut = Value
        End Set
    End Property
    ReadOnly Property StatusCode() As HttpStatusCode
        Get
            Return MyHTTPStatusCode
        End Get
    End Property
    ReadOnly Property FilePath() As String
        Get
            Return MyFilePath
        End Get
    End Property
    Public Sub GoDownload(ByVal worker As System.ComponentModel.BackgroundWorker)
        Dim myReq As HttpWebRequest
        Dim myRes As HttpWebResponse
        myRes = Nothing
        Dim myStrm As Stream
        myStrm = Nothing
        Dim myFS As FileStream
        myFS = Nothing
        Dim myTmp As String
        myTmp = Path.GetTempFileName()
        Dim myBuff(1024) As Byte
        Dim myCount As Integer
        ' Conflict stands for "not completed". It is replaced only after a full uncancelled read
        ' or by the status of an HTTP error response, so a cancelled or failed transfer never
        ' reads as OK.
        MyHTTPStatusCode = HttpStatusCode.Conflict
        Try
            myReq = HttpWebRequest.Create(MyURI)
            myReq.Method = WebRequestMethods.Http.Get
            ' HTTPRequestTimeOut is in seconds, so 30 gives 30000 ms.
            myReq.Timeout = MyHTTPRequestTimeOut * 1000
            myRes = myReq.GetResponse
            myStrm = myRes.GetResponseStream()
            ' GetTempFileName has already created an empty file, so FileMode.Open finds it.
            myFS = File.Open(myTmp, FileMode.Open, System.IO.FileAccess.Write, FileShare.None)
            Do
                myCount = myStrm.Read(myBuff, 0, myBuff.Length)
                If myCount = 0 Then
                    Exit Do
                End If
                myFS.Write(myBuff, 0, myCount)
                ' Cancellation is checked after each chunk is written. A cancelled download leaves
                ' a partial file, which is deleted below because the status stays Conflict.
                If worker.CancellationPending Then
                    Exit Do
                End If
            Loop
            If Not worker.CancellationPending Then
                MyHTTPStatusCode = myRes.StatusCode
            End If
        Catch ex As WebException
            If ex.Status = WebExceptionStatus.ProtocolError Then
                myRes = ex.Response
                MyHTTPStatusCode = myRes.StatusCode
            End If
        Catch ex As Exception
            Throw New Exception(ex.Message)
        Finally
            If myFS IsNot Nothing Then
                myFS.Close()
            End If
            If myStrm IsNot Nothing Then
                myStrm.Close()
            End If
            If myRes IsNot Nothing Then
                myRes.Close()
            End If
        End Try
        ' Only an OK download hands the temporary file to the caller through FilePath. Otherwise
        ' the file is deleted and FilePath is cleared.
        If MyHTTPStatusCode = HttpStatusCode.OK Then
            MyFilePath = myTmp
        Else
            Try
                If File.Exists(myTmp) Then
                    File.Delete(myTmp)
                    MyFilePath = ""
                End If
            Catch ex As Exception

            End Try
        End If
    End Sub
    Public Sub New()
        ' NoContent marks an instance that has not downloaded anything yet.
        MyHTTPStatusCode = HttpStatusCode.NoContent
    End Sub
End Class
