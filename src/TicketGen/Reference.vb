' Acts as a SOAP client for a ticket validation web service. wsTicket reads its endpoint from
' application settings and sends ValidateTicket with whatever OtentikasiHeader is in
' OtentikasiHeaderValue at call time. The call can run synchronously and return the string reply,
' or asynchronously and raise ValidateTicketCompleted with a ValidateTicketCompletedEventArgs. The
' Url and UseDefaultCredentials properties share a flag: default credentials switched on for a
' localhost endpoint are switched off again when the URL moves elsewhere, unless the caller set
' them.
Option Strict Off
Option Explicit On

Imports System
Imports System.Diagnostics
Imports System.Web.Services
Imports System.Web.Services.Protocols
Imports System.ComponentModel
Imports System.Xml.Serialization

Namespace TicketGen

    <System.CodeDom.Compiler.GeneratedCodeAttribute("System.Web.Services", "2.0.50727.42"), _
     System.Diagnostics.DebuggerStepThroughAttribute(), _
     System.ComponentModel.DesignerCategoryAttribute("code"), _
     System.Web.Services.WebServiceBindingAttribute(Name:="wsTicketSoap", [Namespace]:="http://www.ticket-service.example/")> _
    Public Class wsTicket
        Inherits System.Web.Services.Protocols.SoapHttpClientProtocol

        ''' <summary>
        ''' Holds the header that the SoapHeader attribute on ValidateTicket names; it stays Nothing
        ''' until a caller assigns OtentikasiHeaderValue.
        ''' </summary>
        Private otentikasiHeaderValueField As OtentikasiHeader

        ''' <summary>
        ''' This delegate is created on the first asynchronous call and reused for every later one.
        ''' </summary>
        Private ValidateTicketOperationCompleted As System.Threading.SendOrPostCallback

        ''' <summary>
        ''' Records whether UseDefaultCredentials came from the caller; the Url setter resets
        ''' credentials only while this is False.
        ''' </summary>
        Private useDefaultCredentialsSetExplicitly As Boolean

        Public Sub New()
            MyBase.New()
            ' The assignment goes through the shadowing Url setter below, so the credential rule
            ' applies from the start.
            Me.Url = Global.BQ_BEI_Downloader.My.MySettings.Default.BQ_BEI_Downloader_TicketGen_wsTicket
            ' For example, localhost:8080 turns default credentials on and leaves the flag False
            ' so a later URL change can undo it; any other endpoint sets the flag True, so the
            ' setter never resets credentials.
            If (Me.IsLocalFileSystemWebService(Me.Url) = true) Then
                Me.UseDefaultCredentials = true
                Me.useDefaultCredentialsSetExplicitly = false
            Else
                Me.useDefaultCredentialsSetExplicitly = true
            End If
        End Sub

        Public Property OtentikasiHeaderValue() As OtentikasiHeader
            Get
                Return Me.otentikasiHeaderValueField
            End Get
            Set
                Me.otentikasiHeaderValueField = value
            End Set
        End Property

        Public Shadows Property Url() As String
            Get
                Return MyBase.Url
            End Get
            Set
                ' For example, built with localhost:8080 and then given a remote URL, all three
                ' tests hold and default credentials are turned off. If the caller had set
                ' UseDefaultCredentials, the flag is True and that choice is kept.
                If (((Me.IsLocalFileSystemWebService(MyBase.Url) = true)  _
                            AndAlso (Me.useDefaultCredentialsSetExplicitly = false))  _
                            AndAlso (Me.IsLocalFileSystemWebService(value) = false)) Then
                    MyBase.UseDefaultCredentials = false
                End If
                MyBase.Url = value
            End Set
        End Property

        Public Shadows Property UseDefaultCredentials() As Boolean
            Get
                Return MyBase.UseDefaultCredentials
            End Get
            Set
                MyBase.UseDefaultCredentials = value
                ' Any caller assignment marks the choice as explicit, so later URL changes leave
                ' it alone.
                Me.useDefaultCredentialsSetExplicitly = true
            End Set
        End Property

        Public Event ValidateTicketCompleted As ValidateTicketCompletedEventHandler

        <System.Web.Services.Protocols.SoapHeaderAttribute("OtentikasiHeaderValue"), _
         System.Web.Services.Protocols.SoapDocumentMethodAttribute("http://www.ticket-service.example/ValidateTicket", _
                                                                   RequestNamespace:="http://www.ticket-service.example/", _
                                                                   ResponseNamespace:="http://www.ticket-service.example/", _
                                                                   Use:=System.Web.Services.Description.SoapBindingUse.Literal, _
                                                                   ParameterStyle:=System.Web.Services.Protocols.SoapParameterStyle.Wrapped)> _
        Public Function ValidateTicket(ByVal sTicket As String, ByVal sAppIDKey As String, ByVal sSyncID As String) As String
            ' Invoke sends the three arguments in this order as the wrapped request elements and
            ' attaches the header from OtentikasiHeaderValue; element 0 of the reply is the string
            ' result.
            Dim results() As Object = Me.Invoke("ValidateTicket", New Object() {sTicket, sAppIDKey, sSyncID})
            Return CType(results(0), String)
        End Function

        Public Overloads Sub ValidateTicketAsync(ByVal sTicket As String, ByVal sAppIDKey As String, ByVal sSyncID As String)
            Me.ValidateTicketAsync(sTicket, sAppIDKey, sSyncID, Nothing)
        End Sub

        Public Overloads Sub ValidateTicketAsync(ByVal sTicket As String, ByVal sAppIDKey As String, ByVal sSyncID As String, ByVal userState As Object)
            ' Created lazily so that every InvokeAsync shares one callback instance.
            If (Me.ValidateTicketOperationCompleted Is Nothing) Then
                Me.ValidateTicketOperationCompleted = AddressOf Me.OnValidateTicketOperationCompleted
            End If
            ' Returns at once; the callback runs on completion, and userState is the key that
            ' CancelAsync uses to target this call.
            Me.InvokeAsync("ValidateTicket", New Object() {sTicket, sAppIDKey, sSyncID}, Me.ValidateTicketOperationCompleted, userState)
        End Sub

        Private Sub OnValidateTicketOperationCompleted(ByVal arg As Object)
            ' ValidateTicketCompletedEvent is the event's backing delegate; with no handler
            ' attached, the completion is dropped.
            If (Not (Me.ValidateTicketCompletedEvent) Is Nothing) Then
                Dim invokeArgs As System.Web.Services.Protocols.InvokeCompletedEventArgs = CType(arg, System.Web.Services.Protocols.InvokeCompletedEventArgs)
                ' Failure and cancellation are not thrown here; they travel in the event arguments
                ' and surface only when Result is read.
                RaiseEvent ValidateTicketCompleted(Me, New ValidateTicketCompletedEventArgs(invokeArgs.Results, invokeArgs.Error, invokeArgs.Cancelled, invokeArgs.UserState))
            End If
        End Sub

        Public Shadows Sub CancelAsync(ByVal userState As Object)
            MyBase.CancelAsync(userState)
        End Sub

        ''' <summary>
        ''' Returns True only for the host name localhost (in any letter case) on a port of 1024 or
        ''' above; a Nothing URL returns False without building a Uri.
        ''' </summary>
        Private Function IsLocalFileSystemWebService(ByVal url As String) As Boolean
            If ((url Is Nothing)  _
                        OrElse (url Is String.Empty)) Then
                Return false
            End If
            Dim wsUri As System.Uri = New System.Uri(url)
            If ((wsUri.Port >= 1024)  _
                        AndAlso (String.Compare(wsUri.Host, "localHost", System.StringComparison.OrdinalIgnoreCase) = 0)) Then
                Return true
            End If
            Return false
        End Function
    End Class

    <System.CodeDom.Compiler.GeneratedCodeAttribute("System.Xml", "2.0.50727.42"), _
     System.SerializableAttribute(), _
     System.Diagnostics.DebuggerStepThroughAttribute(), _
     System.ComponentModel.DesignerCategoryAttribute("code"), _
     System.Xml.Serialization.XmlTypeAttribute([Namespace]:="http://www.ticket-service.example/"), _
     System.Xml.Serialization.XmlRootAttribute([Namespace]:="http://www.ticket-service.example/", IsNullable:=false)> _
    Public Class OtentikasiHeader
        Inherits System.Web.Services.Protocols.SoapHeader

        ''' <summary>
        ''' Serialized as the Pengguna element of the header.
        ''' </summary>
        Private penggunaField As String

        ''' <summary>
        ''' Serialized as the Kunci element of the header.
        ''' </summary>
        Private kunciField As String

        Private anyAttrField() As System.Xml.XmlAttribute

        Public Property Pengguna() As String
            Get
                Return Me.penggunaField
            End Get
            Set
                Me.penggunaField = value
            End Set
        End Property

        Public Property Kunci() As String
            Get
                Return Me.kunciField
            End Get
            Set
                Me.kunciField = value
            End Set
        End Property

        ''' <summary>
        ''' Collects any XML attributes on the header element that have no matching property.
        ''' </summary>
        <System.Xml.Serialization.XmlAnyAttributeAttribute()> _
        Public Property AnyAttr() As System.Xml.XmlAttribute()
            Get
                Return Me.anyAttrField
            End Get
            Set
                Me.anyAttrField = value
            End Set
        End Property
    End Class

    <System.CodeDom.Compiler.GeneratedCodeAttribute("System.Web.Services", "2.0.50727.42"), _
     System.Diagnostics.DebuggerStepThroughAttribute(), _
     System.ComponentModel.DesignerCategoryAttribute("code")> _
    Public Class ValidateTicketCompletedEventArgs
        Inherits System.ComponentModel.AsyncCompletedEventArgs

        ''' <summary>
        ''' Raw reply array from the asynchronous call; only element 0 is read.
        ''' </summary>
        Private results() As Object

        Friend Sub New(ByVal results() As Object, ByVal exception As System.Exception, ByVal cancelled As Boolean, ByVal userState As Object)
            MyBase.New(exception, cancelled, userState)
            Me.results = results
        End Sub

        Public ReadOnly Property Result() As String
            Get
                ' Throws if the call failed or was cancelled, so handlers should check Error and
                ' Cancelled before reading Result.
                Me.RaiseExceptionIfNecessary
                Return CType(Me.results(0), String)
            End Get
        End Property
    End Class

    <System.CodeDom.Compiler.GeneratedCodeAttribute("System.Web.Services", "2.0.50727.42")> _
    Public Delegate Sub ValidateTicketCompletedEventHandler(ByVal sender As Object, ByVal e As ValidateTicketCompletedEventArgs)

End Namespace
