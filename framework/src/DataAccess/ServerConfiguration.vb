Imports Jalnorex.Pap05.Framework.Library

Namespace DataAccess

    ''' <summary>
    ''' データベース接続設定。既定は設定(DataBase セクション)から読み、クラウドではサーバ接続情報で置き換える。
    ''' </summary>
    Public NotInheritable Class ServerConfiguration

        ''' <summary>
        ''' Process-wide instance, so cloud values set on it affect every connection created
        ''' afterwards.
        ''' </summary>
        Public Shared ReadOnly Property Instance As New ServerConfiguration

        ''' <summary>
        ''' Filled only by SetCloudServerConfiguration. Keys compare without regard to case, so
        ''' pap05db finds Pap05DB.
        ''' </summary>
        Private ReadOnly databaseNames As New Dictionary(Of String, String)(StringComparer.OrdinalIgnoreCase)
        ''' <summary>
        ''' False until SetCloudServerConfiguration runs. Nothing here sets it back, so cloud mode
        ''' lasts as long as the instance.
        ''' </summary>
        Private isCloud As Boolean
        Private cloudServer As String
        Private cloudUserID As String
        Private cloudPassword As String
        Private cloudTimeout As Integer

        Private Sub New()
        End Sub

        ''' <summary>サーバ名</summary>
        Public ReadOnly Property Server As String
            Get
                ' Outside cloud mode the setting is read on every access, so each new connection
                ' string gets the current value.
                Return If(isCloud, cloudServer, RegUtil.GetSettingString("DataBase", "DataBase\Server"))
            End Get
        End Property

        ''' <summary>ログインID</summary>
        Public ReadOnly Property UserID As String
            Get
                Return If(isCloud, cloudUserID, RegUtil.GetSettingString("DataBase", "DataBase\UserID"))
            End Get
        End Property

        ''' <summary>パスワード</summary>
        Public ReadOnly Property Password As String
            Get
                Return If(isCloud, cloudPassword, RegUtil.GetSettingString("DataBase", "DataBase\Password"))
            End Get
        End Property

        ''' <summary>タイムアウト(秒、0は既定の30秒)</summary>
        Public ReadOnly Property Timeout As Integer
            Get
                Dim value As Integer = If(isCloud, cloudTimeout, RegUtil.GetSettingInteger("DataBase", "DataBase\Timeout"))
                ' Zero or a negative value falls back to 30, so a setting of 0 gives 30 while 45
                ' stays 45.
                Return If(value > 0, value, 30)
            End Get
        End Property

        ''' <summary>
        ''' データベースキー(Pap05DB, Pap05LogDB, NMDB, NMLogDB, ShareDB)のデータベース名
        ''' </summary>
        Public Function GetDatabaseName(ByVal dbKey As String) As String
            If isCloud Then
                ' In cloud mode a key that was never set throws KeyNotFoundException.
                Return databaseNames(dbKey)
            End If
            Return RegUtil.GetSettingString("DataBase", "DataBase\" & dbKey)
        End Function

        ''' <summary>
        ''' データベースキーの接続文字列
        ''' </summary>
        Public Function GetConnectionString(ByVal dbKey As String) As String
            ' The cloud flag and the settings are read at call time, so connections created after
            ' SetCloudServerConfiguration go to the cloud server.
            Dim builder As New SqlConnectionStringBuilder
            builder.DataSource = Me.Server
            builder.InitialCatalog = GetDatabaseName(dbKey)
            builder.UserID = Me.UserID
            builder.Password = Me.Password
            ' The same Timeout serves as the connection timeout here and as the command timeout in
            ' DacBase.
            builder.ConnectTimeout = Me.Timeout
            Return builder.ConnectionString
        End Function

        ''' <summary>
        ''' クラウドのサーバ接続情報を設定する(以後の接続はこの情報を使う)
        ''' </summary>
        Public Sub SetCloudServerConfiguration(ByVal dbServer As String, ByVal pap05DbName As String, ByVal pap05LogDbName As String,
                                               ByVal nmDbName As String, ByVal nmLogDbName As String, ByVal shareDbName As String,
                                               ByVal dbUserID As String, ByVal dbPassword As String, ByVal timeout As Integer)
            ' All five database keys are replaced together with the server and credentials before
            ' the flag is set.
            cloudServer = dbServer
            databaseNames("Pap05DB") = pap05DbName
            databaseNames("Pap05LogDB") = pap05LogDbName
            databaseNames("NMDB") = nmDbName
            databaseNames("NMLogDB") = nmLogDbName
            databaseNames("ShareDB") = shareDbName
            cloudUserID = dbUserID
            cloudPassword = dbPassword
            cloudTimeout = timeout
            ' From here on, Server, UserID, Password, Timeout and GetDatabaseName return the cloud
            ' values.
            isCloud = True
        End Sub

    End Class

    ''' <summary>
    ''' データベース接続の生成
    ''' </summary>
    Public NotInheritable Class Connection

        Private Sub New()
        End Sub

        ''' <summary>
        ''' データベースキーの接続を生成する(開かない)
        ''' </summary>
        Public Shared Function Create(ByVal dbKey As String) As SqlConnection
            ' The connection is returned closed. The caller opens and disposes it, as DacBase.Run
            ' does.
            Return New SqlConnection(ServerConfiguration.Instance.GetConnectionString(dbKey))
        End Function

    End Class

    ''' <summary>
    ''' データベースが処理を拒否した時の例外
    ''' </summary>
    <Serializable()>
    Public Class Pap05DBException
        Inherits Exception

        ''' <summary>
        ''' The given message becomes the exception's message, and the original exception is kept as
        ''' InnerException.
        ''' </summary>
        Public Sub New(ByVal message As String, ByVal innerException As Exception)
            MyBase.New(message, innerException)
        End Sub

    End Class

End Namespace
