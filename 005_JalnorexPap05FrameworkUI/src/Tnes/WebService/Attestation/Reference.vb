' Client proxy for a SOAP service with two operations: getAttestationKey sends a member id and a
' password and gets back an Account, and checkAttestationKey sends a key string and gets back a
' string. Each operation can be called three ways on top of SoapHttpClientProtocol: a blocking
' Invoke, a Begin/End pair built on IAsyncResult, or an event-based Async call that raises a
' Completed event with typed result arguments. Url and UseDefaultCredentials are shadowed and
' share a flag. Default credentials that the constructor turned on for a localhost service are
' turned off when Url later moves to a non-local address, unless the caller set them.
Option Strict Off
Option Explicit On

Imports System.ComponentModel
Imports System.Web.Services
Imports System.Web.Services.Protocols
Imports System.Xml.Serialization

Namespace Tnes.WebService.Attestation
    
    <System.CodeDom.Compiler.GeneratedCodeAttribute("System.Web.Services", "4.0.30319.17929"),  _
     System.Diagnostics.DebuggerStepThroughAttribute(),  _
     System.ComponentModel.DesignerCategoryAttribute("code"),  _
     System.Web.Services.WebServiceBindingAttribute(Name:="attestationSoap", [Namespace]:="http://tempuri.org/login/attestation")>  _
    Public Class attestation
        Inherits System.Web.Services.Protocols.SoapHttpClientProtocol
        
        ''' <summary>
        ''' Created on the first Async call and reused by every later one, so each call does not
        ''' allocate a new delegate.
        ''' </summary>
        Private getAttestationKeyOperationCompleted As System.Threading.SendOrPostCallback
        
        Private checkAttestationKeyOperationCompleted As System.Threading.SendOrPostCallback
        
        ''' <summary>
        ''' True once UseDefaultCredentials has come from the caller rather than from the
        ''' constructor's localhost rule; the Url setter leaves credentials alone while it is True.
        ''' </summary>
        Private useDefaultCredentialsSetExplicitly As Boolean
        
        Public Sub New()
            MyBase.New
            Me.Url = "http://server1.example/webservice/login/attestation.asmx"
            ' For a localhost URL on port 1024 or above, default credentials are switched on. The
            ' assignment goes through the shadowed setter, which sets the flag to True, so the
            ' next line must reset it to False; otherwise a later Url change could not undo the
            ' automatic setting.
            If (Me.IsLocalFileSystemWebService(Me.Url) = true) Then
                Me.UseDefaultCredentials = true
                Me.useDefaultCredentialsSetExplicitly = false
            Else
                ' For a non-local endpoint the flag is set so the Url setter never changes
                ' credentials.
                Me.useDefaultCredentialsSetExplicitly = true
            End If
        End Sub
        
        Public Shadows Property Url() As String
            Get
                Return MyBase.Url
            End Get
            Set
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
                ' Any assignment, even to the current value, marks the setting as explicit.
                Me.useDefaultCredentialsSetExplicitly = true
            End Set
        End Property
        
        Public Event getAttestationKeyCompleted As getAttestationKeyCompletedEventHandler
        
        Public Event checkAttestationKeyCompleted As checkAttestationKeyCompletedEventHandler
        
        <System.Web.Services.Protocols.SoapDocumentMethodAttribute("http://tempuri.org/login/attestation/getAttestationKey", RequestNamespace:="http://tempuri.org/login/attestation", ResponseNamespace:="http://tempuri.org/login/attestation", Use:=System.Web.Services.Description.SoapBindingUse.Literal, ParameterStyle:=System.Web.Services.Protocols.SoapParameterStyle.Wrapped)>  _
        Public Function getAttestationKey(ByVal memberId As String, ByVal password As String) As Account
            ' The parameter array must keep the order and count of the SOAP parameters. Element 0
            ' of the response holds the operation's return value.
            Dim results() As Object = Me.Invoke("getAttestationKey", New Object() {memberId, password})
            Return CType(results(0),Account)
        End Function
        
        ''' <summary>
        ''' Finish with EndgetAttestationKey using the returned IAsyncResult; that call blocks until
        ''' the response arrives and raises any call error.
        ''' </summary>
        Public Function BegingetAttestationKey(ByVal memberId As String, ByVal password As String, ByVal callback As System.AsyncCallback, ByVal asyncState As Object) As System.IAsyncResult
            Return Me.BeginInvoke("getAttestationKey", New Object() {memberId, password}, callback, asyncState)
        End Function
        
        Public Function EndgetAttestationKey(ByVal asyncResult As System.IAsyncResult) As Account
            Dim results() As Object = Me.EndInvoke(asyncResult)
            Return CType(results(0),Account)
        End Function
        
        Public Overloads Sub getAttestationKeyAsync(ByVal memberId As String, ByVal password As String)
            Me.getAttestationKeyAsync(memberId, password, Nothing)
        End Sub
        
        Public Overloads Sub getAttestationKeyAsync(ByVal memberId As String, ByVal password As String, ByVal userState As Object)
            If (Me.getAttestationKeyOperationCompleted Is Nothing) Then
                Me.getAttestationKeyOperationCompleted = AddressOf Me.OngetAttestationKeyOperationCompleted
            End If
            ' userState is passed back in the Completed event arguments and is the key CancelAsync
            ' uses to find this call.
            Me.InvokeAsync("getAttestationKey", New Object() {memberId, password}, Me.getAttestationKeyOperationCompleted, userState)
        End Sub
        
        Private Sub OngetAttestationKeyOperationCompleted(ByVal arg As Object)
            ' getAttestationKeyCompletedEvent is the backing delegate that VB creates for the
            ' event. It is Nothing when no handler is attached, and in that case the completion is
            ' dropped without notice.
            If (Not (Me.getAttestationKeyCompletedEvent) Is Nothing) Then
                Dim invokeArgs As System.Web.Services.Protocols.InvokeCompletedEventArgs = CType(arg,System.Web.Services.Protocols.InvokeCompletedEventArgs)
                ' Errors and cancellation are not thrown here; they are carried in the event
                ' arguments and surface when Result is read.
                RaiseEvent getAttestationKeyCompleted(Me, New getAttestationKeyCompletedEventArgs(invokeArgs.Results, invokeArgs.Error, invokeArgs.Cancelled, invokeArgs.UserState))
            End If
        End Sub
        
        <System.Web.Services.Protocols.SoapDocumentMethodAttribute("http://tempuri.org/login/attestation/checkAttestationKey", RequestNamespace:="http://tempuri.org/login/attestation", ResponseNamespace:="http://tempuri.org/login/attestation", Use:=System.Web.Services.Description.SoapBindingUse.Literal, ParameterStyle:=System.Web.Services.Protocols.SoapParameterStyle.Wrapped)>  _
        Public Function checkAttestationKey(ByVal attestationKey As String) As String
            ' The reply is returned as a plain string; this proxy does not interpret it.
            Dim results() As Object = Me.Invoke("checkAttestationKey", New Object() {attestationKey})
            Return CType(results(0),String)
        End Function
        
        Public Function BegincheckAttestationKey(ByVal attestationKey As String, ByVal callback As System.AsyncCallback, ByVal asyncState As Object) As System.IAsyncResult
            Return Me.BeginInvoke("checkAttestationKey", New Object() {attestationKey}, callback, asyncState)
        End Function
        
        Public Function EndcheckAttestationKey(ByVal asyncResult As System.IAsyncResult) As String
            Dim results() As Object = Me.EndInvoke(asyncResult)
            Return CType(results(0),String)
        End Function
        
        Public Overloads Sub checkAttestationKeyAsync(ByVal attestationKey As String)
            Me.checkAttestationKeyAsync(attestationKey, Nothing)
        End Sub
        
        Public Overloads Sub checkAttestationKeyAsync(ByVal attestationKey As String, ByVal userState As Object)
            If (Me.checkAttestationKeyOperationCompleted Is Nothing) Then
                Me.checkAttestationKeyOperationCompleted = AddressOf Me.OncheckAttestationKeyOperationCompleted
            End If
            ' Shares the userState and cancellation rules of getAttestationKeyAsync but uses its
            ' own cached delegate and event.
            Me.InvokeAsync("checkAttestationKey", New Object() {attestationKey}, Me.checkAttestationKeyOperationCompleted, userState)
        End Sub
        
        Private Sub OncheckAttestationKeyOperationCompleted(ByVal arg As Object)
            If (Not (Me.checkAttestationKeyCompletedEvent) Is Nothing) Then
                Dim invokeArgs As System.Web.Services.Protocols.InvokeCompletedEventArgs = CType(arg,System.Web.Services.Protocols.InvokeCompletedEventArgs)
                RaiseEvent checkAttestationKeyCompleted(Me, New checkAttestationKeyCompletedEventArgs(invokeArgs.Results, invokeArgs.Error, invokeArgs.Cancelled, invokeArgs.UserState))
            End If
        End Sub
        
        ''' <summary>
        ''' Cancels the pending Async call whose userState matches; calls made through Invoke or
        ''' BeginInvoke are not affected.
        ''' </summary>
        Public Shadows Sub CancelAsync(ByVal userState As Object)
            MyBase.CancelAsync(userState)
        End Sub
        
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
    
    <System.CodeDom.Compiler.GeneratedCodeAttribute("System.Xml", "4.0.30319.18060"),  _
     System.SerializableAttribute(),  _
     System.Diagnostics.DebuggerStepThroughAttribute(),  _
     System.ComponentModel.DesignerCategoryAttribute("code"),  _
     System.Xml.Serialization.XmlTypeAttribute([Namespace]:="http://tempuri.org/login/attestation")>  _
    Public Class Account
        
        ''' <summary>
        ''' Backing fields that XmlSerializer fills through the public properties when it
        ''' deserializes the response.
        ''' </summary>
        Private attestationKeyField As String
        
        Private errorCodeField As String
        
        Public Property AttestationKey() As String
            Get
                Return Me.attestationKeyField
            End Get
            Set
                Me.attestationKeyField = value
            End Set
        End Property
        
        ''' <summary>
        ''' Returned next to AttestationKey, so a reply can carry a failure code in place of a key.
        ''' </summary>
        Public Property ErrorCode() As String
            Get
                Return Me.errorCodeField
            End Get
            Set
                Me.errorCodeField = value
            End Set
        End Property
    End Class
    
    <System.Diagnostics.DebuggerStepThroughAttribute(),  _
     System.CodeDom.Compiler.GeneratedCodeAttribute("System.Web.Services", "4.0.30319.17929"),  _
     System.ComponentModel.DesignerCategoryAttribute("code")>  _
    Public Class getAttestationKeyCompletedEventArgs
        Inherits System.ComponentModel.AsyncCompletedEventArgs
        
        ''' <summary>
        ''' The results array from the completed invocation; element 0 holds the operation's return
        ''' value.
        ''' </summary>
        Private results() As Object
        
        Friend Sub New(ByVal results() As Object, ByVal exception As System.Exception, ByVal cancelled As Boolean, ByVal userState As Object)
            MyBase.New(exception, cancelled, userState)
            Me.results = results
        End Sub
        
        Public ReadOnly Property Result() As Account
            Get
                ' If the call failed, this throws a TargetInvocationException wrapping the error;
                ' if it was cancelled, it throws InvalidOperationException. Either way, the result
                ' is never read from a failed call.
                Me.RaiseExceptionIfNecessary
                Return CType(Me.results(0),Account)
            End Get
        End Property
    End Class
    
    <System.Diagnostics.DebuggerStepThroughAttribute(),  _
     System.CodeDom.Compiler.GeneratedCodeAttribute("System.Web.Services", "4.0.30319.17929"),  _
     System.ComponentModel.DesignerCategoryAttribute("code")>  _
    Public Class checkAttestationKeyCompletedEventArgs
        Inherits System.ComponentModel.AsyncCompletedEventArgs
        
        Private results() As Object
        
        Friend Sub New(ByVal results() As Object, ByVal exception As System.Exception, ByVal cancelled As Boolean, ByVal userState As Object)
            MyBase.New(exception, cancelled, userState)
            Me.results = results
        End Sub
        
        Public ReadOnly Property Result() As String
            Get
                Me.RaiseExceptionIfNecessary
                ' Reading Result applies the same error and cancellation checks as
                ' getAttestationKeyCompletedEventArgs before returning the string.
                Return CType(Me.results(0),String)
            End Get
        End Property
    End Class
End Namespace
