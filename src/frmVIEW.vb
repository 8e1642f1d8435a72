' Lists the views of a chosen SQL Server database and, for one view, turns each of its columns
' into a line of text built from a user-edited format, then shows that text and copies it to the
' clipboard. On load it fills the database list from master and restores the saved format and
' database. Choosing a database fills the view list, and the find button reads the view's columns
' and passes each row's values to 置換. The format and database are saved only after a search
' succeeds.
Option Strict Off
Option Explicit On
Imports SQLTool.main
Imports SQLTool.main.modMain
Imports System.Data.SqlClient

Public Class frmVIEW

    Public Sub New()
        MyBase.New()

        '    この呼び出しは、Windows フォーム デザイナで必要です。
        InitializeComponent()

        '    InitializeComponent() 呼び出しの後で初期化処理を追加します。

    End Sub

    ''' <summary>
    ''' The database list is filled before the saved selection is set, so that setting SelectedItem
    ''' can raise cboDB_SelectedIndexChanged and load the views. A saved name that is not in the
    ''' list leaves nothing selected.
    ''' </summary>
    Private Sub frmVIEW_Load(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles MyBase.Load
        Dim strSQL As String = ""

        strSQL &= "select name"
        strSQL &= " from sysdatabases"
        strSQL &= " order by name"

        Dim Cnnt As New SqlConnection
        Dim Cmmnd As New SqlCommand
        Dim Rdr As SqlDataReader

        Cnnt.ConnectionString = DB.ConnectionString("", データベース.認証.none, "", "", "master")
        Cnnt.Open()

        With Cmmnd
            .CommandText = strSQL
            .CommandType = CommandType.Text
            .Connection = Cnnt
            Rdr = .ExecuteReader
        End With

        cboDB.Items.Clear()

        While Rdr.Read
            cboDB.Items.Add(GetDbNull(Rdr("name"), "", "", True))
        End While

        Rdr.Close()
        Cnnt.Close()

        txtFmt.Text = DB.ビュー検索
        cboDB.SelectedItem = GetSetting("SQLTool", "接続", "最終デバイス", "")
    End Sub

    ''' <summary>
    ''' The view list is cleared first, so views from the previously chosen database are gone even
    ''' when the new connection fails. On failure it stays empty after the message.
    ''' </summary>
    Private Sub cboDB_SelectedIndexChanged(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles cboDB.SelectedIndexChanged
        cboTABLE.Items.Clear()

        Dim strSQL As String = ""

        strSQL &= "select o.name"
        strSQL &= " from sysobjects o"
        strSQL &= " where OBJECTPROPERTY(o.id, N'IsView') = 1"

        Dim Cnnt As New SqlConnection
        Dim Cmmnd As New SqlCommand
        Dim Rdr As SqlDataReader

        Cnnt.ConnectionString = DB.ConnectionString("", データベース.認証.none, "", "", cboDB.Text)
        Try
            Cnnt.Open()

            With Cmmnd
                .CommandText = strSQL
                .CommandType = CommandType.Text
                .Connection = Cnnt
                Rdr = .ExecuteReader
            End With

            While Rdr.Read
                cboTABLE.Items.Add(GetDbNull(Rdr("name"), "", "", True))
            End While

            Rdr.Close()
            Cnnt.Close()
        Catch appError As Exception
            MsgBox(appError.Message, MsgBoxStyle.Exclamation + MsgBoxStyle.OKOnly, "接続エラー")
            If Cnnt.State <> ConnectionState.Closed Then Cnnt.Close()
        End Try
    End Sub

    ''' <summary>
    ''' Both boxes must have text, and the view name is taken from the box text rather than from a
    ''' selected item.
    ''' </summary>
    Private Sub btnFind_Click(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles btnFind.Click
        If cboDB.Text = "" Then
            MsgBox("データベースを選択してください。", MsgBoxStyle.Information, "検索")
            cboDB.Focus()
            Exit Sub
        End If
        If cboTABLE.Text = "" Then
            MsgBox("テーブルを選択してください。", MsgBoxStyle.Information, "検索")
            cboTABLE.Focus()
            Exit Sub
        End If

        Me.Cursor = Cursors.WaitCursor

        Dim strSQL As String
        Dim strBFR As String
        strBFR = ""
        strSQL = ""

        strSQL &= "select o.name TBL,c.name FLD,t.name TYP,"
        strSQL &= " (CASE t.name "
        ' For these types syscolumns stores the length in bytes at two bytes per character, so it
        ' is halved. For example, an nvarchar(50) column has length 100 and gives FLDSIZE 50.
        ' Other types report the stored length unchanged.
        strSQL &= " WHEN 'nvarchar' THEN c.length / 2 "
        strSQL &= " WHEN 'nchar' THEN  c.length / 2 "
        strSQL &= " WHEN 'ntext' THEN  c.length / 2 "
        strSQL &= " ELSE c.length END ) FLDSIZE"
        strSQL &= " from sysobjects o"
        ' The inner join on systypes drops any row the left join leaves without a column, so only
        ' real columns come back.
        strSQL &= " left join syscolumns c on c.id = o.id"
        strSQL &= " inner join systypes t on c.xtype = t.xusertype"
        ' The name is matched as listed, whatever its owner, even with spaces or symbols, and the
        ' IsView check keeps a same-named table out.
        strSQL &= " where o.name = @VIEW and OBJECTPROPERTY(o.id, N'IsView') = 1"

        Dim Cnnt As New SqlConnection
        Dim Cmmnd As New SqlCommand
        Dim Rdr As SqlDataReader

        Cnnt.ConnectionString = DB.ConnectionString("", データベース.認証.none, "", "", cboDB.Text)
        Try
            Cnnt.Open()

            With Cmmnd
                .CommandText = strSQL
                .CommandType = CommandType.Text
                .Connection = Cnnt
                ' 128 characters is the length of a SQL Server object name.
                .Parameters.Add("@VIEW", SqlDbType.NVarChar, 128).Value = Me.cboTABLE.Text
                Rdr = .ExecuteReader
            End With

            While Rdr.Read
                ' Each column adds one formatted line ending in CRLF, so a view with three columns
                ' gives three lines.
                strBFR &= 置換(txtFmt.Text, GetDbNull(Rdr("TBL"), "", "", True), GetDbNull(Rdr("FLD"), "", "", True), GetDbNull(Rdr("TYP"), "", "", True), GetDbNull(Rdr("FLDSIZE"), "", "", True)) & vbCrLf
            End While

            Rdr.Close()
            Cnnt.Close()
        Catch appError As Exception
            MsgBox(appError.Message, MsgBoxStyle.Exclamation + MsgBoxStyle.OKOnly, "接続エラー")
            If Cnnt.State <> ConnectionState.Closed Then Cnnt.Close()
            Me.Cursor = Cursors.Default
            Exit Sub
        End Try

        Me.txtCopy.Text = strBFR
        ' Passing True keeps the text on the clipboard after the application exits.
        Clipboard.SetDataObject(strBFR, True)

        ' This updates the shared value that frmVIEW_Load reads, so the next time the form opens
        ' it shows this format.
        DB.ビュー検索 = Me.txtFmt.Text

        Call SaveSetting("SQLTool", "接続", "ビュー検索", Me.txtFmt.Text)
        Call SaveSetting("SQLTool", "接続", "最終デバイス", CStr(cboDB.SelectedItem))

        Me.Cursor = Cursors.Default
    End Sub

    Private Sub btnFMT_Click(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles btnF1.Click, btnF2.Click, btnF3.Click, btnF4.Click, btnF5.Click, btnF7.Click
        ' SelectedText replaces the current selection in the format box, or inserts at the caret
        ' when nothing is selected. Focus then returns to the box so typing can continue.
        Dim strBNAM As String = CType(sender, System.Windows.Forms.Button).Name

        If strBNAM = "btnF1" Then
            txtFmt.SelectedText = "{VIEW}"
        ElseIf strBNAM = "btnF2" Then
            txtFmt.SelectedText = "{FIELD}"
        ElseIf strBNAM = "btnF3" Then
            txtFmt.SelectedText = "{TYPE}"
        ElseIf strBNAM = "btnF4" Then
            txtFmt.SelectedText = "{SIZE}"
        ElseIf strBNAM = "btnF5" Then
            txtFmt.SelectedText = "{CHARSIZE()}"
        ElseIf strBNAM = "btnF6" Then
            txtFmt.SelectedText = "{CHARSIZE}"
        ElseIf strBNAM = "btnF7" Then
            txtFmt.SelectedText = "{TAB}"
        End If
        txtFmt.Focus()
    End Sub
End Class
