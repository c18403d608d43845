Namespace DataAccess

    ''' <summary>
    ''' DAC共通処理: SQLの実行。接続が渡されない場合は Pap05DB に接続する。
    ''' </summary>
    Public MustInherit Class DacBase

        ''' <summary>
        ''' 検索してテーブル tableName に読み込む
        ''' </summary>
        ''' <param name="parameters">パラメータ名と値の組</param>
        Public Shared Function Fill(ByVal sql As String, ByVal tableName As String, ByVal conn As SqlConnection, ByVal tran As SqlTransaction,
                                    ByVal timeout As Integer, ByVal ParamArray parameters() As Object) As DataSet
            ' The DataSet is created here so the lambda passed to Run can fill it. The row count
            ' that Run returns is discarded.
            Dim ds As New DataSet
            ' Rows land in a table named tableName, which callers read by that name or as
            ' Tables(0).
            Run(sql, conn, tran, timeout, parameters, Function(command) New SqlDataAdapter(command).Fill(ds, tableName))
            Return ds
        End Function

        ''' <summary>
        ''' 更新して件数を返す
        ''' </summary>
        ''' <param name="parameters">パラメータ名と値の組</param>
        Public Shared Function Execute(ByVal sql As String, ByVal conn As SqlConnection, ByVal tran As SqlTransaction,
                                       ByVal timeout As Integer, ByVal ParamArray parameters() As Object) As Integer
            ' Returns the affected row count from ExecuteNonQuery, which Save depends on.
            Return Run(sql, conn, tran, timeout, parameters, Function(command) command.ExecuteNonQuery())
        End Function

        ''' <summary>
        ''' 更新し、該当行が無ければ登録する
        ''' </summary>
        Public Shared Sub Save(ByVal updateSql As String, ByVal insertSql As String, ByVal conn As SqlConnection, ByVal tran As SqlTransaction,
                               ByVal timeout As Integer, ByVal ParamArray parameters() As Object)
            ' The insert runs only when the update changed zero rows. The same parameter array
            ' serves both statements, so the insert SQL may only use names that are also supplied
            ' for the update.
            If Execute(updateSql, conn, tran, timeout, parameters) = 0 Then
                Execute(insertSql, conn, tran, timeout, parameters)
            End If
        End Sub

        ''' <summary>
        ''' The one place where a command is built and run. The action receives the prepared
        ''' command, and its Integer result is passed back.
        ''' </summary>
        Private Shared Function Run(ByVal sql As String, ByVal conn As SqlConnection, ByVal tran As SqlTransaction, ByVal timeout As Integer,
                                    ByVal parameters() As Object, ByVal action As Func(Of SqlCommand, Integer)) As Integer
            Dim own As SqlConnection = Nothing
            Try
                ' Without a caller connection, a Pap05DB connection is opened here and disposed in
                ' Finally. A caller's connection is used as it is and left open.
                If conn Is Nothing Then
                    own = Connection.Create("Pap05DB")
                    own.Open()
                    conn = own
                End If
                Using command As New SqlCommand(sql, conn, tran)
                    ' A timeout of 0 or less uses ServerConfiguration.Timeout, which is itself 30
                    ' when the setting is 0 or less.
                    command.CommandTimeout = If(timeout > 0, timeout, ServerConfiguration.Instance.Timeout)
                    ' Parameters alternate name and value, so ("@JimushoID", "J001", "@UserID",
                    ' "u1") gives i = 0 and 2. An odd-length array fails with
                    ' IndexOutOfRangeException on the last name.
                    For i As Integer = 0 To parameters.Length - 1 Step 2
                        ' 日付の既定値(未設定)は Null として渡す
                        Dim value As Object = parameters(i + 1)
                        ' Nothing and Date.MinValue both become DBNull, so an unset Date is stored
                        ' as NULL rather than year 1, which SQL Server datetime cannot hold.
                        If value Is Nothing OrElse (TypeOf value Is Date AndAlso CDate(value) = Date.MinValue) Then
                            value = DBNull.Value
                        End If
                        ' AddWithValue infers the SQL type from the .NET value, so a String is
                        ' sent as nvarchar.
                        command.Parameters.AddWithValue(CStr(parameters(i)), value)
                    Next
                    Return action(command)
                End Using
            Catch ex As SqlException
                ' Only SqlException is wrapped, with the original kept as InnerException. Other
                ' exceptions propagate unchanged.
                Throw New Pap05DBException(ex.Message, ex)
            Finally
                ' Disposes only the connection opened here, and does so on failure too.
                If own IsNot Nothing Then
                    own.Dispose()
                End If
            End Try
        End Function

    End Class

End Namespace
