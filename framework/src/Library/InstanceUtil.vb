Imports System.IO
Imports System.Reflection

Namespace Library

    ''' <summary>
    ''' 実行時に読み込むDLLのクラスの生成と呼び出し
    ''' </summary>
    Public NotInheritable Class InstanceUtil

        Private Sub New()
        End Sub

        ''' <summary>
        ''' アプリケーションのフォルダのDLLからクラスを生成する(DLLが無い場合は Nothing)
        ''' </summary>
        ''' <param name="className">クラス名(名前空間は省略可)</param>
        Public Shared Function CreateInstance(ByVal dllName As String, ByVal className As String, ByVal args() As Object) As Object
            ' Resolves dllName against the application base directory rather than the current
            ' directory, so the DLL must sit in or under the application folder.
            Dim path As String = IO.Path.Combine(AppDomain.CurrentDomain.BaseDirectory, dllName)
            If Not File.Exists(path) Then
                Return Nothing
            End If
            Dim assembly As Assembly = Assembly.LoadFrom(path)
            ' GetType needs the namespace-qualified name. If that finds nothing, the fallback
            ' takes the first type whose simple Name equals className, and First throws
            ' InvalidOperationException when no type matches.
            Dim type As Type = assembly.GetType(className)
            If type Is Nothing Then
                type = assembly.GetTypes().First(Function(t) t.Name = className)
            End If
            ' Activator picks the public constructor whose parameters fit args.
            Return Activator.CreateInstance(type, args)
        End Function

        ''' <summary>
        ''' インスタンスのメソッドを呼び出す
        ''' </summary>
        Public Shared Function ExcuteInstanceMethod(ByVal instance As Object, ByVal methodName As String, ByVal params() As Object) As Object
            Try
                Return instance.GetType().GetMethod(methodName).Invoke(instance, params)
            Catch ex As TargetInvocationException
                ' Rethrows the exception raised inside the invoked method, so callers catch its
                ' real type instead of TargetInvocationException.
                Throw ex.InnerException
            End Try
        End Function

    End Class

End Namespace
