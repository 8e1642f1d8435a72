' Drives the program's own forms as a user would, on the test's thread.
Imports System.Reflection
Imports SQLTool.main
Imports Xunit

' The forms share one display and the program's settings, so tests run one at a time.
<Assembly: CollectionBehavior(DisableTestParallelization:=True)>

Public Module Forms
    Public Const Password As String = "test-pw"
    Private Prepared As Boolean

    ' Points the server search at this machine before anything reads the settings.
    Public Sub Prepare()
        If Prepared Then Exit Sub
        SaveSetting("SQLTool", "接続", "サーバー検索先", "127.0.0.1")
        SaveSetting("SQLTool", "接続", "SQLServer", "(localhost)")
        SaveSetting("SQLTool", "接続", "認証", "2")
        SaveSetting("SQLTool", "接続", "ユーザー", "sa")
        Prepared = True
    End Sub

    Public Sub Pump(ByVal milliseconds As Integer)
        Dim until = Now.AddMilliseconds(milliseconds)
        Do While Now < until
            Application.DoEvents()
            Threading.Thread.Sleep(10)
        Loop
    End Sub

    ' Runs action; each message box it shows is answered, and its caption and text are returned.
    Public Function Messages(ByVal action As Action) As List(Of String)
        Dim shown As New List(Of String)
        Dim timer As New Timer With {.Interval = 50}
        AddHandler timer.Tick, Sub()
                                   For Each box In Application.OpenForms.Cast(Of Form).Where(Function(f) f.GetType().Name = "MessageBoxForm").ToList()
                                       shown.Add(box.Text & ":" & box.GetType().GetField("msgbox_text", BindingFlags.NonPublic Or BindingFlags.Instance).GetValue(box))
                                       box.Close()
                                   Next
                               End Sub
        timer.Start()
        action()
        Pump(100)
        timer.Dispose()
        Return shown
    End Function

    ' Fills 接続 for SQL Server 認証 as sa and clicks 接続; returns the message boxes shown.
    Public Function Connect(ByVal login As frmLOGIN, ByVal server As String, ByVal pass As String) As List(Of String)
        login.cboSQLServer.Text = server
        login.optSQL認証.Checked = True
        login.txtユーザー.Text = "sa"
        login.txtパスワード.Text = pass
        Return Messages(AddressOf login.btnConnect.PerformClick)
    End Function

    ' Connects through 接続 with SQL Server 認証, as the program's other forms expect.
    Public Sub LogIn()
        Prepare()
        Using login As New frmLOGIN
            login.Show()
            Assert.Empty(Connect(login, "(localhost)", Password))
        End Using
    End Sub

    Public Function Lines(ByVal text As String) As String()
        Return text.Split({vbCrLf}, StringSplitOptions.RemoveEmptyEntries)
    End Function
End Module
