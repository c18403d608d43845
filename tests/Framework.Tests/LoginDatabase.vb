Imports System.IO
Imports Jalnorex.Pap05.Framework.BusinessLogic
Imports Jalnorex.Pap05.Framework.Data
Imports Jalnorex.Pap05.Framework.DataAccess
Imports Microsoft.Win32

''' <summary>
''' A fresh office database on the SQL Server stand-in (named by SQLSERVER_STANDIN), with the
''' schema loaded, set up the way the program does it: through SetCloudServerConfiguration.
''' </summary>
Public Class LoginDatabase

    ''' <summary>
    ''' The process ID and this shared counter together make each database name unique, e.g. the
    ''' second instance in process 4321 gets "Pap05_4321_2".
    ''' </summary>
    Private Shared counter As Integer
    Public ReadOnly Logic As New FwkLoginLogic()
    Public ReadOnly User As New UserContextData With {.JimushoID = "J001"}
    Public ReadOnly Pap05DB As String
    ''' <summary>
    ''' The server name is read from an environment variable and used both for the logic's
    ''' configuration and for direct connections.
    ''' </summary>
    Public ReadOnly Server As String = Environment.GetEnvironmentVariable("SQLSERVER_STANDIN")

    Public Sub New()
        counter += 1
        Pap05DB = "Pap05_" & Process.GetCurrentProcess().Id & "_" & counter
        ' The logic is given five database names made from one base (Log, NM, NMLog and Share
        ' suffixes) and a timeout of 15.
        Logic.SetCloudServerConfiguration(User, Server, Pap05DB, Pap05DB & "Log", Pap05DB & "NM", Pap05DB & "NMLog", Pap05DB & "Share", "sa", "secret", 15)
        ' Schema.sql is read from the test output folder and run on the main database through
        ' Open.
        Run(File.ReadAllText(Path.Combine(AppDomain.CurrentDomain.BaseDirectory, "Schema.sql")))
        ' Every instance puts these settings back to 0, because tests switch them to 1 in the
        ' shared registry.
        Setting("JLoginSelect", "LoginInfo", 0)
        Setting("System", "Cloud", 0)
        Setting("System", "Remote", 0)
    End Sub

    ''' <summary>
    ''' The value is stored as text via ToString, so the integer 1 becomes "1", which RegUtil's
    ''' integer read turns back into 1.
    ''' </summary>
    Public Shared Sub Setting(ByVal section As String, ByVal key As String, ByVal value As Object)
        Using reg = Registry.CurrentUser.CreateSubKey("Software\Jalnorex\Pap05\" & section)
            reg.SetValue(key, value.ToString())
        End Using
    End Sub

    ''' <summary>
    ''' Without a name, the connection opens the main database; the caller owns the open connection
    ''' and must dispose of it.
    ''' </summary>
    Public Function Open(Optional ByVal database As String = Nothing) As SqlConnection
        Dim conn As New SqlConnection(New SqlConnectionStringBuilder With {.DataSource = Server, .InitialCatalog = If(database, Pap05DB), .UserID = "sa", .Password = "secret"}.ConnectionString)
        conn.Open()
        Return conn
    End Function

    ''' <summary>Runs SQL with parameters given as name, value pairs.</summary>
    Public Function Run(ByVal sql As String, ParamArray ByVal parameters() As Object) As Integer
        Using conn = Open()
            Return DacBase.Execute(sql, conn, Nothing, 0, parameters)
        End Using
    End Function

    Public Function Rows(ByVal sql As String, ParamArray ByVal parameters() As Object) As DataRow()
        Using conn = Open()
            ' Select() with no filter returns every row of the first table filled.
            Return DacBase.Fill(sql, "Rows", conn, Nothing, 0, parameters).Tables(0).Select()
        End Using
    End Function

    Public Sub AddUser(ByVal userID As String, ByVal password As String, Optional ByVal admin As Boolean = False, Optional ByVal komonsaki As Boolean = False, Optional ByVal internalID As Integer = 0)
        ' @U is bound twice, so each user's UserName equals its UserID.
        Run("INSERT INTO USR_USER (JimushoID, UserID, UserName, Password, AdminiPermission, KomonsakiUserKbn, InternalID) VALUES (@J, @U, @U, @P, @A, @K, @I)",
            "@J", User.JimushoID, "@U", userID, "@P", password, "@A", admin, "@K", komonsaki, "@I", internalID)
    End Sub

    Public Function Login(ByVal userID As String, ByVal password As String, ByVal terminal As String,
                          Optional ByVal localType As FwkConst.LocalType = FwkConst.LocalType.SERVER, Optional ByVal emergency As Integer = 0) As LoginResultData
        ' The credentials are written into the shared User context before each call; the terminal
        ' GUID is the terminal name plus "-guid", so "PC-A" logs in as "PC-A-guid".
        User.User.UserID = userID
        User.User.Password = password
        Return Logic.Login(User, terminal & "-guid", terminal, 10, localType, emergency)
    End Function

End Class
