' Example: logs a user in on the SQL Server stand-in (SQLSERVER_STANDIN = "127.0.0.1,<port>").
' Writes the settings, loads the schema and the user into a fresh database, logs in, tries the same
' user from a second terminal (refused) and logs out, printing each result.
' Usage: LoginDemo.exe <user ID> <password> <terminal name>
Imports System.IO
Imports Jalnorex.Pap05.Framework.BusinessLogic
Imports Jalnorex.Pap05.Framework.Data
Imports Jalnorex.Pap05.Framework.DataAccess
Imports Microsoft.Win32

Public Module Program

    Private Sub Setting(ByVal section As String, ByVal key As String, ByVal value As String)
        ' CreateSubKey opens the key or creates it under the current user, so repeated runs
        ' overwrite the values.
        Using reg = Registry.CurrentUser.CreateSubKey("Software\Jalnorex\Pap05\" & section)
            reg.SetValue(key, value)
        End Using
    End Sub

    Private Sub Print(ByVal what As String, ByVal result As LoginResultData)
        ' Code.ToString prints the enum name, for example Succeed. An empty message prints only
        ' the name, otherwise the message follows after a space.
        Console.WriteLine(what & ": " & result.Code.ToString() & If(result.Message = "", "", " " & result.Message))
    End Sub

    Public Function Main(ByVal args() As String) As Integer
        If args.Length < 3 Then
            Console.Error.WriteLine("usage: LoginDemo <user ID> <password> <terminal name>")
            Return 2
        End If
        ' A timestamp down to milliseconds gives each run a new database name.
        Dim database As String = "Pap05Demo_" & DateTime.Now.ToString("yyyyMMddHHmmssfff")
        ' The server comes from an environment variable in host,port form and is written before
        ' any connection is made.
        Setting("DataBase", "DataBase\Server", Environment.GetEnvironmentVariable("SQLSERVER_STANDIN"))
        Setting("DataBase", "DataBase\Pap05DB", database)
        Setting("DataBase", "DataBase\UserID", "sa")
        Setting("DataBase", "DataBase\Password", "demo")
        Setting("JLoginSelect", "LoginInfo", "0")
        ' With Cloud and Remote at 0, isCloud and isRemote in FwkAccessControllerLogic answer
        ' False.
        Setting("System", "Cloud", "0")
        Setting("System", "Remote", "0")

        ' Connection.Create builds its connection string from the settings just written, so those
        ' writes must come first.
        Using conn = Connection.Create("Pap05DB")
            conn.Open()
            ' Schema.sql from the program folder is sent as a single batch on the new database.
            Call New SqlCommand(File.ReadAllText(Path.Combine(AppDomain.CurrentDomain.BaseDirectory, "Schema.sql")), conn).ExecuteNonQuery()
            ' The user name is set to the user ID, and the office is fixed as J001 to match the
            ' context built below.
            Dim insert As New SqlCommand("INSERT INTO USR_USER (JimushoID, UserID, UserName, Password) VALUES (@JimushoID, @UserID, @UserID, @Password)", conn)
            insert.Parameters.AddWithValue("@JimushoID", "J001")
            insert.Parameters.AddWithValue("@UserID", args(0))
            insert.Parameters.AddWithValue("@Password", args(1))
            insert.ExecuteNonQuery()
        End Using
        Console.WriteLine("database " & database & " with user " & args(0))

        Dim logic As New FwkLoginLogic()
        ' The context must carry the same office J001 and the credentials just inserted.
        Dim user As New UserContextData With {.JimushoID = "J001"}
        user.User.UserID = args(0)
        user.User.Password = args(1)
        Print("login on " & args(2), logic.Login(user, args(2) & "-guid", args(2), 10, FwkConst.LocalType.SERVER, 0))
        ' Only the terminal name and GUID differ from the first login, so this result shows how a
        ' second login of the same user is handled.
        Print("login on " & args(2) & "-2", logic.Login(user, args(2) & "-2-guid", args(2) & "-2", 10, FwkConst.LocalType.SERVER, 0))
        ' Logs out using the first terminal's GUID.
        logic.DeleteLoginUser(user, args(2) & "-guid")
        Console.WriteLine("logout on " & args(2))
        Return 0
    End Function

End Module
