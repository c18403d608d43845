Option Strict Off
Option Explicit On

Imports System.ComponentModel
Imports System.Web.Services
Imports System.Web.Services.Protocols
Imports System.Xml.Serialization

Namespace SmartUpdate
    
    ''' <summary>
    ''' One of these exists per asynchronous service call. The proxy builds it from the finished
    ''' call's InvokeCompletedEventArgs and passes the raw results array straight through.
    ''' </summary>
    <System.Diagnostics.DebuggerStepThroughAttribute(),  _
     System.CodeDom.Compiler.GeneratedCodeAttribute("System.Web.Services", "4.0.30319.33440"),  _
     System.ComponentModel.DesignerCategoryAttribute("code")>  _
    Public Class IsConnectCompletedEventArgs
        Inherits System.ComponentModel.AsyncCompletedEventArgs
        
        ''' <summary>
        ''' results(0) holds the service's return value. The array has meaning only when the call
        ''' neither failed nor was cancelled.
        ''' </summary>
        Private results() As Object
        
        ''' <summary>
        ''' Friend, so only this assembly can construct it; handlers receive ready-made instances.
        ''' </summary>
        Friend Sub New(ByVal results() As Object, ByVal exception As System.Exception, ByVal cancelled As Boolean, ByVal userState As Object)
            ' Passes the failure, the cancellation flag and the caller's token to
            ' AsyncCompletedEventArgs, which exposes them as Error, Cancelled and UserState;
            ' UserState is how a handler tells apart several IsConnect calls running at the same
            ' time.
            MyBase.New(exception, cancelled, userState)
            ' Keeps the array reference itself rather than a copy, so Result reads whatever
            ' element 0 holds at the moment it is asked.
            Me.results = results
        End Sub
        
        ''' <summary>
        ''' A Nothing in results(0) converts to Nothing rather than throwing, so a handler that gets
        ''' past the exception checks should still test the returned ResultData for Nothing. If the
        ''' array itself is Nothing or empty, reading it fails with NullReferenceException or
        ''' IndexOutOfRangeException instead.
        ''' </summary>
        Public ReadOnly Property Result() As ResultData
            Get
                ' Throws instead of returning when Error is set (wrapped in
                ' TargetInvocationException) or the call was cancelled
                ' (InvalidOperationException). Check Error and Cancelled first if a handler must
                ' not throw.
                Me.RaiseExceptionIfNecessary
                ' The cast relies on this operation returning a ResultData; any other type raises
                ' InvalidCastException here.
                Return CType(Me.results(0),ResultData)
            End Get
        End Property
    End Class
    
    ''' <summary>
    ''' Holds the completion data for Login. It follows the IsConnectCompletedEventArgs pattern and
    ''' differs only in the type that Result casts element 0 to. DebuggerStepThrough makes the
    ''' debugger step over its members, and DesignerCategory("code") keeps it out of design view.
    ''' </summary>
    <System.Diagnostics.DebuggerStepThroughAttribute(),  _
     System.CodeDom.Compiler.GeneratedCodeAttribute("System.Web.Services", "4.0.30319.33440"),  _
     System.ComponentModel.DesignerCategoryAttribute("code")>  _
    Public Class LoginCompletedEventArgs
        Inherits System.ComponentModel.AsyncCompletedEventArgs
        
        ''' <summary>
        ''' Only element 0 is ever read; any further elements are ignored.
        ''' </summary>
        Private results() As Object
        
        ''' <summary>
        ''' Error and Cancelled are read-only once the base constructor sets them, so Result's
        ''' checks always see the state the call finished in.
        ''' </summary>
        Friend Sub New(ByVal results() As Object, ByVal exception As System.Exception, ByVal cancelled As Boolean, ByVal userState As Object)
            MyBase.New(exception, cancelled, userState)
            Me.results = results
        End Sub
        
        ''' <summary>
        ''' Login returns the whole ContextData rather than only a ResultData, so the result and the
        ''' Local, Web and FTP settings arrive in one reply.
        ''' </summary>
        Public ReadOnly Property Result() As ContextData
            Get
                ' When Error and Cancelled are both set, the error is the one raised, because the
                ' base class checks Error before Cancelled.
                Me.RaiseExceptionIfNecessary
                ' If the reply holds something other than a ContextData, for example a ResultData,
                ' this cast throws InvalidCastException; a Nothing element comes back as Nothing.
                Return CType(Me.results(0),ContextData)
            End Get
        End Property
    End Class
    
    ''' <summary>
    ''' Holds the completion data for Logout. Its Result has the same ResultData shape as IsConnect,
    ''' so code that inspects one can be shared with the other.
    ''' </summary>
    <System.Diagnostics.DebuggerStepThroughAttribute(),  _
     System.CodeDom.Compiler.GeneratedCodeAttribute("System.Web.Services", "4.0.30319.33440"),  _
     System.ComponentModel.DesignerCategoryAttribute("code")>  _
    Public Class LogoutCompletedEventArgs
        Inherits System.ComponentModel.AsyncCompletedEventArgs
        
        Private results() As Object
        
        Friend Sub New(ByVal results() As Object, ByVal exception As System.Exception, ByVal cancelled As Boolean, ByVal userState As Object)
            MyBase.New(exception, cancelled, userState)
            ' The array is shared rather than copied, as in the other completion classes.
            Me.results = results
        End Sub
        
        Public ReadOnly Property Result() As ResultData
            Get
                ' A handler reached by a failed logout should read Error instead of Result, which
                ' would throw.
                Me.RaiseExceptionIfNecessary
                ' The cast needs results to hold at least one element; a Nothing element passes
                ' through unchanged.
                Return CType(Me.results(0),ResultData)
            End Get
        End Property
    End Class
    
    ''' <summary>
    ''' Holds the completion data for ChangePassword, with a ResultData result.
    ''' </summary>
    <System.Diagnostics.DebuggerStepThroughAttribute(),  _
     System.CodeDom.Compiler.GeneratedCodeAttribute("System.Web.Services", "4.0.30319.33440"),  _
     System.ComponentModel.DesignerCategoryAttribute("code")>  _
    Public Class ChangePasswordCompletedEventArgs
        Inherits System.ComponentModel.AsyncCompletedEventArgs
        
        Private results() As Object
        
        Friend Sub New(ByVal results() As Object, ByVal exception As System.Exception, ByVal cancelled As Boolean, ByVal userState As Object)
            MyBase.New(exception, cancelled, userState)
            Me.results = results
        End Sub
        
        Public ReadOnly Property Result() As ResultData
            Get
                ' After a failed password change this throws TargetInvocationException, whose
                ' InnerException is the original failure; unwrap it to reach the service's
                ' message.
                Me.RaiseExceptionIfNecessary
                Return CType(Me.results(0),ResultData)
            End Get
        End Property
    End Class
    
    ''' <summary>
    ''' Holds the completion data for SuccessDownload, with the same ResultData result and the same
    ''' throwing rules as IsConnect.
    ''' </summary>
    <System.Diagnostics.DebuggerStepThroughAttribute(),  _
     System.CodeDom.Compiler.GeneratedCodeAttribute("System.Web.Services", "4.0.30319.33440"),  _
     System.ComponentModel.DesignerCategoryAttribute("code")>  _
    Public Class SuccessDownloadCompletedEventArgs
        Inherits System.ComponentModel.AsyncCompletedEventArgs
        
        Private results() As Object
        
        Friend Sub New(ByVal results() As Object, ByVal exception As System.Exception, ByVal cancelled As Boolean, ByVal userState As Object)
            MyBase.New(exception, cancelled, userState)
            Me.results = results
        End Sub
        
        Public ReadOnly Property Result() As ResultData
            Get
                ' Cancellation surfaces here as InvalidOperationException, not as a Nothing
                ' result.
                Me.RaiseExceptionIfNecessary
                Return CType(Me.results(0),ResultData)
            End Get
        End Property
    End Class
    
    ''' <summary>
    ''' Holds the completion data for SetDownloadLog, with a ResultData result.
    ''' </summary>
    <System.Diagnostics.DebuggerStepThroughAttribute(),  _
     System.CodeDom.Compiler.GeneratedCodeAttribute("System.Web.Services", "4.0.30319.33440"),  _
     System.ComponentModel.DesignerCategoryAttribute("code")>  _
    Public Class SetDownloadLogCompletedEventArgs
        Inherits System.ComponentModel.AsyncCompletedEventArgs
        
        Private results() As Object
        
        Friend Sub New(ByVal results() As Object, ByVal exception As System.Exception, ByVal cancelled As Boolean, ByVal userState As Object)
            MyBase.New(exception, cancelled, userState)
            Me.results = results
        End Sub
        
        Public ReadOnly Property Result() As ResultData
            Get
                Me.RaiseExceptionIfNecessary
                ' Element 0 must be a ResultData or Nothing; any other type throws
                ' InvalidCastException.
                Return CType(Me.results(0),ResultData)
            End Get
        End Property
    End Class
    
    ''' <summary>
    ''' Holds the completion data for GetWindowContext. Unlike the classes above it, it yields a
    ''' ResultDataSet, so handlers cannot share code with the ResultData-returning operations.
    ''' </summary>
    <System.Diagnostics.DebuggerStepThroughAttribute(),  _
     System.CodeDom.Compiler.GeneratedCodeAttribute("System.Web.Services", "4.0.30319.33440"),  _
     System.ComponentModel.DesignerCategoryAttribute("code")>  _
    Public Class GetWindowContextCompletedEventArgs
        Inherits System.ComponentModel.AsyncCompletedEventArgs
        
        Private results() As Object
        
        Friend Sub New(ByVal results() As Object, ByVal exception As System.Exception, ByVal cancelled As Boolean, ByVal userState As Object)
            MyBase.New(exception, cancelled, userState)
            Me.results = results
        End Sub
        
        ''' <summary>
        ''' A plain ResultDataSet, with no HTMLPath.
        ''' </summary>
        Public ReadOnly Property Result() As ResultDataSet
            Get
                ' Check Error and Cancelled first if the handler must not throw.
                Me.RaiseExceptionIfNecessary
                Return CType(Me.results(0),ResultDataSet)
            End Get
        End Property
    End Class
    
    ''' <summary>
    ''' Holds the completion data for GetWindowContextCloud. Its Result has the same declared type
    ''' as GetWindowContextCompletedEventArgs.Result, so one handler body can serve both.
    ''' </summary>
    <System.Diagnostics.DebuggerStepThroughAttribute(),  _
     System.CodeDom.Compiler.GeneratedCodeAttribute("System.Web.Services", "4.0.30319.33440"),  _
     System.ComponentModel.DesignerCategoryAttribute("code")>  _
    Public Class GetWindowContextCloudCompletedEventArgs
        Inherits System.ComponentModel.AsyncCompletedEventArgs
        
        Private results() As Object
        
        Friend Sub New(ByVal results() As Object, ByVal exception As System.Exception, ByVal cancelled As Boolean, ByVal userState As Object)
            MyBase.New(exception, cancelled, userState)
            Me.results = results
        End Sub
        
        ''' <summary>
        ''' This Cloud variant still yields a plain ResultDataSet, without HTMLPath.
        ''' </summary>
        Public ReadOnly Property Result() As ResultDataSet
            Get
                Me.RaiseExceptionIfNecessary
                ' Any type other than ResultDataSet, or Nothing, in element 0 throws
                ' InvalidCastException here.
                Return CType(Me.results(0),ResultDataSet)
            End Get
        End Property
    End Class
    
    ''' <summary>
    ''' Holds the completion data for HasUpdate, with a ResultDataSet result.
    ''' </summary>
    <System.Diagnostics.DebuggerStepThroughAttribute(),  _
     System.CodeDom.Compiler.GeneratedCodeAttribute("System.Web.Services", "4.0.30319.33440"),  _
     System.ComponentModel.DesignerCategoryAttribute("code")>  _
    Public Class HasUpdateCompletedEventArgs
        Inherits System.ComponentModel.AsyncCompletedEventArgs
        
        Private results() As Object
        
        Friend Sub New(ByVal results() As Object, ByVal exception As System.Exception, ByVal cancelled As Boolean, ByVal userState As Object)
            MyBase.New(exception, cancelled, userState)
            Me.results = results
        End Sub
        
        Public ReadOnly Property Result() As ResultDataSet
            Get
                ' A failed update check throws here, so check Error and Cancelled first if the
                ' caller must not stop on it.
                Me.RaiseExceptionIfNecessary
                Return CType(Me.results(0),ResultDataSet)
            End Get
        End Property
    End Class
    
    ''' <summary>
    ''' Holds the completion data for GetNewsInfo, with a ResultDataSet result.
    ''' </summary>
    <System.Diagnostics.DebuggerStepThroughAttribute(),  _
     System.CodeDom.Compiler.GeneratedCodeAttribute("System.Web.Services", "4.0.30319.33440"),  _
     System.ComponentModel.DesignerCategoryAttribute("code")>  _
    Public Class GetNewsInfoCompletedEventArgs
        Inherits System.ComponentModel.AsyncCompletedEventArgs
        
        Private results() As Object
        
        Friend Sub New(ByVal results() As Object, ByVal exception As System.Exception, ByVal cancelled As Boolean, ByVal userState As Object)
            MyBase.New(exception, cancelled, userState)
            Me.results = results
        End Sub
        
        Public ReadOnly Property Result() As ResultDataSet
            Get
                Me.RaiseExceptionIfNecessary
                ' Nothing in element 0 comes back as Nothing, so an empty reply must be tested for
                ' before its members are used.
                Return CType(Me.results(0),ResultDataSet)
            End Get
        End Property
    End Class
    
    ''' <summary>
    ''' Holds the completion data for GetNewsInfoCloud. Its Result is typed ResultDataSetCloud
    ''' rather than ResultDataSet, so code moved from a GetNewsInfo handler must change its variable
    ''' type.
    ''' </summary>
    <System.Diagnostics.DebuggerStepThroughAttribute(),  _
     System.CodeDom.Compiler.GeneratedCodeAttribute("System.Web.Services", "4.0.30319.33440"),  _
     System.ComponentModel.DesignerCategoryAttribute("code")>  _
    Public Class GetNewsInfoCloudCompletedEventArgs
        Inherits System.ComponentModel.AsyncCompletedEventArgs
        
        Private results() As Object
        
        Friend Sub New(ByVal results() As Object, ByVal exception As System.Exception, ByVal cancelled As Boolean, ByVal userState As Object)
            MyBase.New(exception, cancelled, userState)
            Me.results = results
        End Sub
        
        ''' <summary>
        ''' Only this operation returns ResultDataSetCloud, the one result type that carries
        ''' HTMLPath.
        ''' </summary>
        Public ReadOnly Property Result() As ResultDataSetCloud
            Get
                Me.RaiseExceptionIfNecessary
                ' A plain ResultDataSet in element 0 would throw InvalidCastException at this cast
                ' unless it is also a ResultDataSetCloud.
                Return CType(Me.results(0),ResultDataSetCloud)
            End Get
        End Property
    End Class
    
    ''' <summary>
    ''' Holds the completion data for GetDownloadInfo, with a ResultDataSet result.
    ''' </summary>
    <System.Diagnostics.DebuggerStepThroughAttribute(),  _
     System.CodeDom.Compiler.GeneratedCodeAttribute("System.Web.Services", "4.0.30319.33440"),  _
     System.ComponentModel.DesignerCategoryAttribute("code")>  _
    Public Class GetDownloadInfoCompletedEventArgs
        Inherits System.ComponentModel.AsyncCompletedEventArgs
        
        Private results() As Object
        
        Friend Sub New(ByVal results() As Object, ByVal exception As System.Exception, ByVal cancelled As Boolean, ByVal userState As Object)
            MyBase.New(exception, cancelled, userState)
            Me.results = results
        End Sub
        
        Public ReadOnly Property Result() As ResultDataSet
            Get
                Me.RaiseExceptionIfNecessary
                ' Follows the same cast and Nothing rules as the other ResultDataSet results.
                Return CType(Me.results(0),ResultDataSet)
            End Get
        End Property
    End Class
    
    ''' <summary>
    ''' Holds the completion data for getMaxByte. It is the only class here whose Result is a value
    ''' type, a Long.
    ''' </summary>
    <System.Diagnostics.DebuggerStepThroughAttribute(),  _
     System.CodeDom.Compiler.GeneratedCodeAttribute("System.Web.Services", "4.0.30319.33440"),  _
     System.ComponentModel.DesignerCategoryAttribute("code")>  _
    Public Class getMaxByteCompletedEventArgs
        Inherits System.ComponentModel.AsyncCompletedEventArgs
        
        Private results() As Object
        
        Friend Sub New(ByVal results() As Object, ByVal exception As System.Exception, ByVal cancelled As Boolean, ByVal userState As Object)
            MyBase.New(exception, cancelled, userState)
            Me.results = results
        End Sub
        
        ''' <summary>
        ''' A value type, so there is no Nothing to signal an empty reply.
        ''' </summary>
        Public ReadOnly Property Result() As Long
            Get
                ' With Option Strict Off the later CType uses VB's runtime conversion: an Integer
                ' 5 becomes 5L, a String "12" becomes 12, and a Double 2.5 rounds to even, giving
                ' 2. Text that is not numeric throws InvalidCastException.
                Me.RaiseExceptionIfNecessary
                ' Under VB conversion rules CType of Nothing to Long gives 0, so a missing value
                ' reads as 0 rather than throwing.
                Return CType(Me.results(0),Long)
            End Get
        End Property
    End Class
End Namespace
