Imports sql = System.Data.SqlClient
Imports System.Net.Sockets
Imports System.Text
Imports System.Math
Imports SQLTool.main

Partial Public Class frmLOGIN

    Public Sub New()
        MyBase.New()

        'この呼び出しは、Windows フォーム デザイナで必要です。
        InitializeComponent()

        'InitializeComponent() 呼び出しの後で初期化を追加します。

    End Sub

    Private Sock As New UdpClient
    Private thr As Threading.Thread

    Private Sub btnCancel_Click(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles btnCancel.Click
        Me.Close()
    End Sub

    Private Sub btnConnect_Click(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles btnConnect.Click

        ' The wait cursor is restored at the end of this handler whether the connection test
        ' succeeds or fails.
        Me.Cursor = Cursors.WaitCursor

        Dim myDB As New main.データベース
        Dim oConn As sql.SqlConnection = New sql.SqlConnection, oCmd As New sql.SqlCommand
        ' It stays none if neither option is checked; with Select Case True the first checked
        ' option wins.
        Dim 認証 As Integer = データベース.認証.none

        With Me
            Select Case True
                Case .optWIN認証.Checked
                    認証 = データベース.認証.windows認証
                Case .optSQL認証.Checked
                    認証 = データベース.認証.SQL認証
            End Select

            ' The test connection always targets the master database, whatever database is used
            ' later.
            oConn.ConnectionString = myDB.ConnectionString(.cboSQLServer.Text, 認証, .txtユーザー.Text, .txtパスワード.Text, "master")

            With oCmd
                ' The query only proves that the server accepts the login; the reader is closed at
                ' once and its rows are never read.
                .CommandText = "SELECT name from master.dbo.sysdatabases"
                .CommandType = CommandType.Text
                .Connection = oConn
            End With

            Try
                Dim rs As sql.SqlDataReader

                oConn.Open()
                rs = oCmd.ExecuteReader
                rs.Close()
                oConn.Close()

                ' DB and the stored settings change only after a successful test, so a failed
                ' attempt keeps the previous values.
                DB.ServerName = .cboSQLServer.Text
                DB.認証方法 = 認証
                DB.ユーザー = .txtユーザー.Text
                DB.パスワード = .txtパスワード.Text
                Call SaveSetting("SQLTool", "接続", "SQLServer", .cboSQLServer.Text)
                Call SaveSetting("SQLTool", "接続", "認証", 認証)
                Call SaveSetting("SQLTool", "接続", "ユーザー", .txtユーザー.Text)
                ' The password is kept encrypted for this Windows user (DPAPI); データベース.New reads it back.
                Call SaveSetting("SQLTool", "接続", "パスワード", Convert.ToBase64String(Security.Cryptography.ProtectedData.Protect(Encoding.UTF8.GetBytes(.txtパスワード.Text), Nothing, Security.Cryptography.DataProtectionScope.CurrentUser)))

                Me.Close()

            Catch appError As Exception
                ' On failure the form stays open so the user can correct the input and retry.
                MsgBox(appError.Message, MsgBoxStyle.Exclamation + MsgBoxStyle.OKOnly, "接続エラー")
                If oConn.State <> ConnectionState.Closed Then oConn.Close()
            End Try

        End With

        Me.Cursor = Cursors.Default

    End Sub

    Private Sub frmLOGIN_Load(
        ByVal sender As System.Object, _
        ByVal e As System.EventArgs) _
    Handles MyBase.Load

        ' The reader runs Listener on a separate thread, because Receive blocks until a datagram
        ' arrives.
        Dim UDP As New UDPReader

        Dim Query(0) As Byte
        Query(0) = 2
        ' A one-byte query goes to UDP port 1434 at the saved search address, which defaults to
        ' the broadcast address. Replies come back to the same socket that Listener reads.
        Me.Sock.Send(Query, 1, GetSetting("SQLTool", "接続", "サーバー検索先", System.Net.IPAddress.Broadcast.ToString), 1434)

        With UDP
            .SQLCombo = Me.cboSQLServer
            .Sock = Me.Sock
            Me.thr = New Threading.Thread(AddressOf UDP.Listener)
            Me.thr.Start()
        End With

        'タイマー初期化
        Me.Timer1.Interval = 1000
        ' The one-second tick ends discovery, so only replies arriving within that window are
        ' listed.
        Me.Timer1.Start()

        ' Fields are prefilled from DB; an authentication value other than the two known ones
        ' leaves both options as the designer set them.
        With DB
            Me.cboSQLServer.Text = .ServerName
            Select Case .認証方法
                Case データベース.認証.windows認証
                    Me.optWIN認証.Checked = True
                Case データベース.認証.SQL認証
                    Me.optSQL認証.Checked = True
            End Select
            Me.txtユーザー.Text = .ユーザー
            Me.txtパスワード.Text = .パスワード
        End With

    End Sub

    Private Sub frmLOGIN_Disposed(sender As Object, e As System.EventArgs) Handles MyBase.Disposed

        ' Closing the socket also ends any Receive still blocked in Listener.
        Me.thr.Abort()
        Me.Sock.Close()

    End Sub

    '1秒間SQLサーバ放送を待つ
    Private Sub Timer1_Tick(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles Timer1.Tick

        ' The timer is stopped first so that discovery is shut down on the first tick only.
        Me.Timer1.Stop()
        Me.thr.Abort()
        Me.Sock.Close()

        Me.Cursor = Cursors.Default

    End Sub

    ''' <summary>
    ''' Turns server replies into combo entries; SQLCombo and Sock must be set before Listener
    ''' starts.
    ''' </summary>
    Public Class UDPReader
        Public SQLCombo As ComboBox
        Public Sock As UdpClient

        Public Sub Listener()

            Dim SvrName As String
            Dim rcvEP As System.Net.IPEndPoint

            ' The combo belongs to the form's thread: each change to it is posted there, in order.
            Me.SQLCombo.BeginInvoke(New MethodInvoker(AddressOf Me.SQLCombo.Items.Clear))
            Me.SQLCombo.BeginInvoke(New Action(Of Object)(AddressOf Me.SQLCombo.Items.Add), "(localhost)")

            rcvEP = New System.Net.IPEndPoint(System.Net.IPAddress.Any, 0)

            Do
                Dim bin As Byte() = Me.Sock.Receive(rcvEP)
                ' With no zero byte idx is -1, so the whole datagram is decoded as text.
                Dim idx As Integer = System.Array.IndexOf(bin, CType(0, Byte))

                Dim SQLName As String = System.Text.Encoding.Default.GetString(bin, idx + 1, bin.Length - idx - 1)

                Dim Entries() As String, Entry As String
                Dim Sep As String = ""
                Dim Inst As Boolean
                SvrName = ""

                Entries = Split(SQLName, ";")

                ' An entry that follows a ServerName or InstanceName key is a value and is joined
                ' with a backslash. A later ServerName key flushes the collected name. For
                ' example,
                ' "ServerName;HOST;InstanceName;SQLEXPRESS;ServerName;H2;InstanceName;MSSQLSERVER"
                ' yields "HOST\SQLEXPRESS" at the second key and "H2" at the end.
                For Each Entry In Entries
                    If Inst Then
                        ' MSSQLSERVER is dropped once a host name is collected, so a default
                        ' instance is listed by host name alone.
                        If Not (Not SvrName = "" And Entry = "MSSQLSERVER") Then
                            SvrName = SvrName & Sep & Entry
                            Sep = "\"
                        End If
                    End If
                    Inst = (InStr(Entry, "ServerName") <> 0) Or (InStr(Entry, "InstanceName") <> 0)
                    If Not SvrName = "" And InStr(Entry, "ServerName") <> 0 Then
                        Me.SQLCombo.BeginInvoke(New Action(Of Object)(AddressOf Me.SQLCombo.Items.Add), SvrName)
                        SvrName = "" : Sep = ""
                    End If
                Next

                ' The last server in a reply has no following ServerName key, so it is added here.
                If Not SvrName = "" Then
                    Me.SQLCombo.BeginInvoke(New Action(Of Object)(AddressOf Me.SQLCombo.Items.Add), SvrName)
                End If

            Loop

        End Sub
    End Class

End Class
