' Two event-argument classes carry the results of the asynchronous setClient and linkageOffice web
' service operations to their completion handlers. Each is built with the raw result array, any
' error, the cancellation flag and the caller's state. Its Result property first rethrows a
' failure or cancellation, then casts the first array element to the operation's return type
' (Client or String).
Option Strict Off
Option Explicit On

Imports System
Imports System.ComponentModel
Imports System.Diagnostics
Imports System.Web.Services
Imports System.Web.Services.Protocols
Imports System.Xml.Serialization

Namespace Tnes.WebService.ClientOperator

    <System.CodeDom.Compiler.GeneratedCodeAttribute("System.Web.Services", "4.0.30319.17929"),  _
     System.Diagnostics.DebuggerStepThroughAttribute(),  _
     System.ComponentModel.DesignerCategoryAttribute("code")>  _
    Public Class setClientCompletedEventArgs
        Inherits System.ComponentModel.AsyncCompletedEventArgs
        
        ''' <summary>
        ''' Raw return values of the operation, of which Result reads only element 0.
        ''' </summary>
        Private results() As Object
        
        Friend Sub New(ByVal results() As Object, ByVal exception As System.Exception, ByVal cancelled As Boolean, ByVal userState As Object)
            MyBase.New(exception, cancelled, userState)
            ' Result indexes element 0, so a Nothing or empty array here surfaces as an exception
            ' only when Result is read.
            Me.results = results
        End Sub
        
        '''<summary>
        '''オペレーション setClient の完了イベント時に返される結果を取得します。
        '''</summary>
        Public ReadOnly Property Result() As Client
            Get
                ' A failed or cancelled call throws here, so handlers should check Error or
                ' Cancelled before reading Result.
                Me.RaiseExceptionIfNecessary
                ' An element of another type raises InvalidCastException; a Nothing element yields
                ' Nothing.
                Return CType(Me.results(0),Client)
            End Get
        End Property
    End Class
    
    <System.CodeDom.Compiler.GeneratedCodeAttribute("System.Web.Services", "4.0.30319.17929"),  _
     System.Diagnostics.DebuggerStepThroughAttribute(),  _
     System.ComponentModel.DesignerCategoryAttribute("code")>  _
    Public Class linkageOfficeCompletedEventArgs
        Inherits System.ComponentModel.AsyncCompletedEventArgs
        
        Private results() As Object
        
        Friend Sub New(ByVal results() As Object, ByVal exception As System.Exception, ByVal cancelled As Boolean, ByVal userState As Object)
            MyBase.New(exception, cancelled, userState)
            Me.results = results
        End Sub
        
        '''<summary>
        '''オペレーション linkageOffice の完了イベント時に返される結果を取得します。
        '''</summary>
        Public ReadOnly Property Result() As String
            Get
                Me.RaiseExceptionIfNecessary
                ' Same rethrow-then-cast order as setClient, here with a String result.
                Return CType(Me.results(0),String)
            End Get
        End Property
    End Class
    
End Namespace
