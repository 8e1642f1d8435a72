' Lets the user pick a database and one of its user tables, then turns each column of that table
' into a line of text from a template. Load fills cboDB from master's database list. Picking a
' database fills cboTABLE with its tables. btnFind reads each column's table, name, type and size
' and passes them through 置換 with the template in txtFmt. The result goes to txtCopy and the
' clipboard. The template and the last database and table are then saved, and Load reads those
' settings back on the next run.
Imports System.Data.SqlClient
Imports SQLTool.main

Partial Public Class frmTABLE

    Public Sub New()
        MyBase.New()

        'この呼び出しは、Windows フォーム デザイナで必要です。
        InitializeComponent()

        'InitializeComponent() 呼び出しの後で初期化を追加します。
    End Sub

    ''' <summary>
    ''' The database list is read from the master catalog, so it does not depend on any saved
    ''' choice.
    ''' </summary>
    Private Sub frmTABLE_Load(ByVal sender As Object, ByVal e As System.EventArgs) Handles MyBase.Load
        Dim sqlCmd As SqlCommand
        Dim sqlCn As SqlConnection
        Dim rdr As SqlDataReader
        Dim strSQL As String
        '
        strSQL = ""
        strSQL = strSQL & "select name"
        strSQL = strSQL & " from sysdatabases"
        strSQL = strSQL & " order by name"
        '
        sqlCn = New SqlConnection
        sqlCmd = New SqlCommand
        '
        sqlCn.ConnectionString = DB.ConnectionString("", データベース.認証.none, "", "", "master")
        sqlCn.Open()
        '
        With sqlCmd
            .CommandText = strSQL
            .CommandType = CommandType.Text
            .Connection = sqlCn
            rdr = sqlCmd.ExecuteReader()
        End With
        '
        cboDB.Items.Clear()
        '
        Do While rdr.Read()
            cboDB.Items.Add(GetDbNull(rdr("name"), "", "", True))
        Loop
        rdr.Close()
        sqlCn.Close()
        '
        txtFmt.Text = DB.テーブル検索

        ' The database is restored before the table. If the assignment changes the selection,
        ' cboDB_SelectedIndexChanged fills cboTABLE first, so the saved table can be found in the
        ' list on the next line.
        cboDB.SelectedItem = GetSetting("SQLTool", "接続", "最終デバイス")
        cboTABLE.SelectedItem = GetSetting("SQLTool", "接続", "最終テーブル")

    End Sub

    ''' <summary>
    ''' Runs on each change of database and rebuilds the table list from that database's sysobjects.
    ''' Clearing first keeps tables from the previous database out of the list.
    ''' </summary>
    Private Sub cboDB_SelectedIndexChanged(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles cboDB.SelectedIndexChanged
        Dim sqlCmd As SqlCommand
        Dim sqlCn As SqlConnection
        Dim rdr As SqlDataReader
        Dim strSQL As String
        '
        cboTABLE.Items.Clear()
        strSQL = ""
        strSQL = strSQL & "select o.name"
        strSQL = strSQL & " from sysobjects o"
        strSQL = strSQL & " where OBJECTPROPERTY(o.id, N'IsUserTable') = 1"
        '
        sqlCn = New SqlConnection
        sqlCmd = New SqlCommand
        '
        sqlCn.ConnectionString = DB.ConnectionString("", データベース.認証.none, "", "", cboDB.Text)
        Try
            sqlCn.Open()
            '
            With sqlCmd
                .CommandText = strSQL
                .CommandType = CommandType.Text
                .Connection = sqlCn
                rdr = sqlCmd.ExecuteReader()
            End With
            '
            Do While rdr.Read()
                cboTABLE.Items.Add(GetDbNull(rdr("name"), "", "", True))
            Loop
            rdr.Close()
            sqlCn.Close()
        Catch appError As Exception
            ' A connection or query failure is shown to the user rather than thrown, which leaves
            ' cboTABLE empty.
            MsgBox(appError.Message, MsgBoxStyle.Exclamation + MsgBoxStyle.OKOnly, "接続エラー")
            If sqlCn.State <> ConnectionState.Closed Then sqlCn.Close()
        End Try
    End Sub

    Private Sub btnFind_Click(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles btnFind.Click
        Dim sqlCmd As SqlCommand
        Dim sqlCn As SqlConnection
        Dim rdr As SqlDataReader
        Dim strSQL As String
        Dim strResult As String
        '
        If cboDB.Text = "" Then
            MsgBox("データベースを選択してください。", MsgBoxStyle.Information, "検索")
            cboDB.Focus()
            Exit Sub
        End If
        '
        If cboTABLE.Text = "" Then
            MsgBox("テーブルを選択してください。", MsgBoxStyle.Information, "検索")
            cboTABLE.Focus()
            Exit Sub
        End If
        '
        Cursor = Cursors.WaitCursor
        '
        strResult = ""
        strSQL = ""
        strSQL = strSQL & "select o.name TBL,c.name FLD,t.name TYP,"
        strSQL = strSQL & " (CASE t.name "
        ' nvarchar, nchar and ntext store two bytes per character, so the byte length is halved:
        ' an nvarchar(50) column has a length of 100 and reports 50.
        strSQL = strSQL & " WHEN 'nvarchar' THEN c.length / 2 "
        strSQL = strSQL & " WHEN 'nchar' THEN  c.length / 2 "
        strSQL = strSQL & " WHEN 'ntext' THEN  c.length / 2 "
        strSQL = strSQL & " ELSE c.length END ) FLDSIZE"
        strSQL = strSQL & " from sysobjects o"
        strSQL = strSQL & " left join syscolumns c on c.id = o.id"
        strSQL = strSQL & " inner join systypes t on c.xtype = t.xusertype"
        strSQL = strSQL & " where o.name = @TableName and OBJECTPROPERTY(o.id, N'IsUserTable') = 1"
        '
        sqlCn = New SqlConnection
        sqlCmd = New SqlCommand
        '
        sqlCn.ConnectionString = DB.ConnectionString("", データベース.認証.none, "", "", cboDB.Text)
        Try
            sqlCn.Open()
            '
            With sqlCmd
                .CommandText = strSQL
                .CommandType = CommandType.Text
                .Connection = sqlCn
                ' The name is matched as listed, whatever its owner, so names holding spaces, dots or
                ' brackets match too; passing it as a parameter keeps it out of the SQL text.
                .Parameters.AddWithValue("@TableName", cboTABLE.Text)
                rdr = sqlCmd.ExecuteReader()
            End With
            '
            Do While rdr.Read()
                ' Each column adds one line: the template with the table, field, type and size
                ' values put in, followed by a line break.
                strResult = strResult & 置換(txtFmt.Text, GetDbNull(rdr("TBL"), "", "", True), GetDbNull(rdr("FLD"), "", "", True), GetDbNull(rdr("TYP"), "", "", True), GetDbNull(rdr("FLDSIZE"), "", "", True)) & vbCrLf
            Loop
            rdr.Close()
            sqlCn.Close()
        Catch appError As Exception
            MsgBox(appError.Message, MsgBoxStyle.Exclamation + MsgBoxStyle.OKOnly, "接続エラー")
            ' On failure the cursor is restored and the method exits, so txtCopy, the clipboard
            ' and the saved settings keep their old values.
            If sqlCn.State <> ConnectionState.Closed Then sqlCn.Close()
            Cursor = Cursors.Default
            Exit Sub
        End Try
        '
        txtCopy.Text = strResult
        ' Passing True keeps the text on the clipboard after the program exits.
        Clipboard.SetDataObject(strResult, True)
        '
        DB.テーブル検索 = txtFmt.Text
        SaveSetting("SQLTool", "接続", "テーブル検索", txtFmt.Text)
        SaveSetting("SQLTool", "接続", "最終デバイス", CStr(cboDB.SelectedItem))
        SaveSetting("SQLTool", "接続", "最終テーブル", CStr(cboTABLE.SelectedItem))
        '
        Cursor = Cursors.Default
    End Sub

    ''' <summary>
    ''' Inserts a placeholder token at the caret of txtFmt, replacing any selected text. The button
    ''' is found by its Name, so renaming a button stops its case from matching. Focus goes back to
    ''' txtFmt so typing can carry on.
    ''' </summary>
    Private Sub btnFMT_Click(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles btnF1.Click, btnF2.Click, btnF3.Click, btnF4.Click, btnF5.Click, btnF7.Click
        Select Case CType(sender, Button).Name
            Case "btnF1"
                txtFmt.SelectedText = "{TABLE}"
            Case "btnF2"
                txtFmt.SelectedText = "{FIELD}"
            Case "btnF3"
                txtFmt.SelectedText = "{TYPE}"
            Case "btnF4"
                txtFmt.SelectedText = "{SIZE}"
            Case "btnF5"
                txtFmt.SelectedText = "{CHARSIZE()}"
            Case "btnF6"
                txtFmt.SelectedText = "{CHARSIZE}"
            Case "btnF7"
                txtFmt.SelectedText = "{TAB}"
        End Select
        txtFmt.Focus()
    End Sub

End Class
