Imports SQLTool.main
Imports Xunit

''' <summary>
''' Tests the login form against a local server: server discovery, both authentication modes, and a
''' failed login.
''' </summary>
Public Class LoginTests
    ''' <summary>
    ''' Calls Forms.Prepare rather than Forms.LogIn, so the login form is the one doing the
    ''' connecting.
    ''' </summary>
    Private Function Shown() As frmLOGIN
        Forms.Prepare()
        Dim login As New frmLOGIN
        login.Show()
        Return login
    End Function

    <Fact>
    Public Sub FindsTheServerBesideLocalhost()
        ' As under a debugger: a control touched from another thread throws.
        Control.CheckForIllegalCrossThreadCalls = True
        Using login = Shown()
            Forms.Pump(1500)
            ' After pumping for a while, the server list holds both "(localhost)" and "localhost".
            Assert.Equal({"(localhost)", "localhost"}, login.cboSQLServer.Items.Cast(Of String).ToArray())
        End Using
    End Sub

    <Fact>
    Public Sub ConnectsWithSqlServerLoginAndSavesIt()
        Using login = Shown()
            ' No messages from Forms.Connect means success, and a successful login disposes the
            ' form.
            Assert.Empty(Forms.Connect(login, "localhost", Forms.Password))
            Assert.True(login.IsDisposed)
        End Using
        Assert.Equal("localhost", GetSetting("SQLTool", "接続", "SQLServer"))
        Assert.Equal("2", GetSetting("SQLTool", "接続", "認証"))
        ' The stored password differs from the one typed, yet データベース reads back the original.
        Assert.NotEqual(Forms.Password, GetSetting("SQLTool", "接続", "パスワード"))
        Assert.Equal(Forms.Password, New データベース().パスワード)
        Assert.Equal("localhost", DB.ServerName)
    End Sub

    <Fact>
    Public Sub ConnectsWithWindowsLogin()
        Using login = Shown()
            login.cboSQLServer.Text = "(localhost)"
            login.optWIN認証.Checked = True
            Assert.Empty(Forms.Messages(AddressOf login.btnConnect.PerformClick))
            Assert.True(login.IsDisposed)
        End Using
        Assert.Equal("1", GetSetting("SQLTool", "接続", "認証"))
        Forms.LogIn()
    End Sub

    <Fact>
    Public Sub WrongPasswordShowsConnectionErrorAndStays()
        Using login = Shown()
            ' A wrong password yields exactly one message, the connection error with the server's
            ' login failure, and the form stays open.
            Assert.StartsWith("接続エラー:Login failed for user 'sa'.", Assert.Single(Forms.Connect(login, "(localhost)", "wrong")))
            Assert.True(login.Visible)
        End Using
        Assert.NotEqual("wrong", GetSetting("SQLTool", "接続", "パスワード"))
    End Sub
End Class
