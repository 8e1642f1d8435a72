' Windows form that finds each user table in a chosen SQL Server database having a column with a
' given name, and writes one line of text per match from an editable format. On load it fills the
' database list from master's sysdatabases and restores the last format and database. The find
' button runs a catalog query and passes each row's table, column, type and size, with the format
' text, to 置換. It then shows the joined lines, copies them to the clipboard and stores the format
' and database with SaveSetting. The format buttons insert placeholder tokens into that format.
Option Strict Off
Option Explicit On

Imports System.Data.SqlClient
Imports SQLTool.main

Public Class frmField
    Inherits System.Windows.Forms.Form

    Private Sub btnFind_Click(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles btnFind.Click
        ' With no database chosen, the search stops before any connection is made.
        If cboDB.Text = "" Then
            MsgBox("データベースを選択してください。", vbInformation, "検索")
            Exit Sub
        End If
        Me.Cursor = Cursors.WaitCursor

        Dim SQL As String
        Dim strBuf As String
        SQL = ""
        strBuf = ""
        SQL += "select o.name TBL,c.name FLD,t.name TYP,"
        ' The n-types store two bytes per character, so their byte length is halved: an
        ' nvarchar(50) column has length 100 and is reported as 50.
        SQL += " (CASE t.name "
        SQL += " WHEN 'nvarchar' THEN c.length / 2 "
        SQL += " WHEN 'nchar' THEN  c.length / 2 "
        SQL += " WHEN 'ntext' THEN  c.length / 2 "
        SQL += " ELSE c.length END ) FLDSIZE"
        SQL += " from sysobjects o"
        SQL += " left join syscolumns c on c.id = o.id and "
        ' The column name is matched inside the join condition, so tables without the column yield
        ' null column rows, which the filter below removes.
        SQL += " c.name = @FLD"
        SQL += " inner join systypes t on c.xtype = t.xusertype"
        SQL += " where OBJECTPROPERTY(o.id, N'IsUserTable') = 1"
        SQL += " and  not c.name is null"

        Dim objReader As SqlDataReader
        Dim Cn As New SqlConnection
        Dim Cmd As New SqlCommand
        Cn.ConnectionString = DB.ConnectionString("", データベース.認証.none, "", "", cboDB.Text)

        Try
            Cn.Open()
            With Cmd
                .CommandText = SQL
                .CommandType = CommandType.Text
                .Connection = Cn
                ' The name is sent as a parameter rather than concatenated into the SQL text.
                .Parameters.Add("@FLD", SqlDbType.NVarChar, 128).Value = txtFld.Text
                objReader = .ExecuteReader
                With objReader
                    Do While .Read
                        ' Each result row adds one formatted line ending in CRLF.
                        strBuf += 置換(txtFmt.Text, _
                                    GetDbNull(.Item("TBL"), "", "", True), _
                                    GetDbNull(.Item("FLD"), "", "", True), _
                                    GetDbNull(.Item("TYP"), "", "", True), _
                                    GetDbNull(.Item("FLDSIZE"), "", "", True)) + vbCrLf
                    Loop
                    .Close()
                End With
                Cn.Close()
            End With
        Catch appError As Exception
            ' On any failure the output box, clipboard and saved settings are left unchanged.
            MsgBox(appError.Message, MsgBoxStyle.Exclamation + MsgBoxStyle.OKOnly, "接続エラー")
            If Cn.State <> ConnectionState.Closed Then Cn.Close()
            Me.Cursor = Cursors.Default
            Exit Sub
        End Try
        txtCopy.Text = strBuf
        ' True keeps the copied text on the clipboard after the program exits.
        Clipboard.SetDataObject(strBuf, True)
        ' Stored in DB so the next load of this form starts with the same format.
        DB.フィールド検索 = txtFmt.Text
        SaveSetting("SQLTool", "接続", "フィールド検索", txtFmt.Text)
        SaveSetting("SQLTool", "接続", "最終デバイス", cboDB.SelectedItem)
        Me.Cursor = Cursors.Default
    End Sub

    Private Sub frmField_Load(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles MyBase.Load
        Dim SQL As String
        SQL = ""
        SQL += "select name"
        SQL += " from sysdatabases"
        SQL += " order by name"

        Dim objReader As SqlDataReader
        Dim Cn As New SqlConnection
        Dim Cmd As New SqlCommand
        ' The database list is read from master, where sysdatabases is queried.
        Cn.ConnectionString = DB.ConnectionString("", データベース.認証.none, "", "", "master")
        Cn.Open()
        With Cmd
            .CommandText = SQL
            .CommandType = CommandType.Text
            .Connection = Cn
            objReader = .ExecuteReader
            With objReader
                cboDB.Items.Clear()
                Do While .Read
                    cboDB.Items.Add(GetDbNull(.Item("name"), "", "", True))
                Loop
                .Close()
            End With
            Cn.Close()
        End With


        txtFmt.Text = DB.フィールド検索
        cboDB.SelectedItem = GetSetting("SQLTool", "接続", "最終デバイス", "")
    End Sub

    Private Sub btnFMT_Click(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles btnF5.Click, btnF4.Click, btnF3.Click, btnF2.Click, btnF1.Click, btnF7.Click
        ' One handler serves the token buttons and picks the token by the clicked button's name.
        Select Case CType(sender, System.Windows.Forms.Button).Name
            Case "btnF1"
                ' SelectedText replaces the current selection, or inserts at the caret when
                ' nothing is selected.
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
        ' Focus returns to the format box so typing can continue after the token.
        txtFmt.Focus()
    End Sub
End Class
