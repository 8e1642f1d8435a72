' Lets the user pick a database and one of its stored procedures, then turns each of that
' procedure's parameters into a line of text from an editable template. Load lists the databases
' from master and restores the last database used; that selection change fills the procedure list.
' Find reads the parameter metadata, formats each row through 置換, shows the text and copies it to
' the clipboard. The template and last database are kept with SaveSetting and read back on the
' next load.
Imports System.Data.SqlClient
Imports SQLTool.main.modMain
Imports SQLTool.main.データベース

Public Class frmSP

    Public Sub New()
        MyBase.New()
        InitializeComponent()
    End Sub

    Private Sub frmSP_Load(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles MyBase.Load
        Dim sql As String
        Dim cmd As SqlCommand
        Dim cnn As SqlConnection
        Dim rd As SqlDataReader

        sql = ""
        ' Reads the database names from the master catalog, sorted by name, to fill the database
        ' list.
        sql &= "select name"
        sql &= " from sysdatabases"
        sql &= " order by name"
        cnn = New SqlConnection
        cmd = New SqlCommand
        cnn.ConnectionString = DB.ConnectionString("", 認証.none, "", "", "master")
        cnn.Open()
        With cmd
            .CommandText = sql
            .CommandType = CommandType.Text
            .Connection = cnn
            rd = .ExecuteReader
        End With

        cboDB.Items.Clear()
        While rd.Read
            cboDB.Items.Add(GetDbNull(rd("name"), "", "", True))
        End While
        rd.Close()
        cnn.Close()

        ' The template starts from the value held in DB, which Find updates after each successful
        ' run.
        txtFmt.Text = DB.ストアード検索
        ' When the saved name matches a listed item, this changes the selection and so raises
        ' SelectedIndexChanged, which loads that database's procedures.
        cboDB.SelectedItem = GetSetting("SQLTool", "接続", "最終デバイス", "")

    End Sub

    Private Sub cboDB_SelectedIndexChanged(ByVal sender As Object, ByVal e As System.EventArgs) Handles cboDB.SelectedIndexChanged
        Dim sql As String
        Dim cmd As SqlCommand
        Dim cnn As SqlConnection
        Dim rd As SqlDataReader

        ' Cleared before connecting, so a failed connection leaves the procedure list empty rather
        ' than showing the previous database's procedures.
        cboTABLE.Items.Clear()

        sql = ""
        ' Lists every object in the chosen database that OBJECTPROPERTY reports as a procedure,
        ' unsorted.
        sql &= "select o.name"
        sql &= " from sysobjects o"
        sql &= " where OBJECTPROPERTY(o.id, N'IsProcedure') = 1"
        cnn = New SqlConnection
        cmd = New SqlCommand
        cnn.ConnectionString = DB.ConnectionString("", 認証.none, "", "", cboDB.Text)
        Try
            cnn.Open()
            With cmd
                .CommandText = sql
                .CommandType = CommandType.Text
                .Connection = cnn
                rd = .ExecuteReader
            End With

            While rd.Read
                cboTABLE.Items.Add(GetDbNull(rd("name"), "", "", True))
            End While
            rd.Close()
            cnn.Close()
        Catch appError As Exception
            MsgBox(appError.Message, MsgBoxStyle.Exclamation + MsgBoxStyle.OKOnly, "接続エラー")
            ' Only the connection is closed on failure; the error is shown and the handler ends.
            If cnn.State <> ConnectionState.Closed Then cnn.Close()
        End Try

    End Sub

    Private Sub btnFind_Click(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles btnFind.Click

        ' Both lists must have a value before querying; the empty one gets focus so the user can
        ' fill it.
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
        ' The wait cursor is reset on both the error path and the success path.
        Me.Cursor = System.Windows.Forms.Cursors.WaitCursor

        Dim wk As String
        Dim sql As String
        Dim cmd As SqlCommand
        Dim cnn As SqlConnection
        Dim rd As SqlDataReader

        wk = ""
        sql = ""
        ' syscolumns stores lengths in bytes, and the Unicode types use two bytes per character,
        ' so they are halved: an nvarchar(50) parameter has length 100 and yields FLDSIZE 50.
        sql &= "select o.name TBL,c.name FLD,t.name TYP,"
        sql &= " (CASE t.name "
        sql &= " WHEN 'nvarchar' THEN c.length / 2 "
        sql &= " WHEN 'nchar' THEN  c.length / 2 "
        sql &= " WHEN 'ntext' THEN  c.length / 2 "
        sql &= " ELSE c.length END ) FLDSIZE"
        sql &= " from sysobjects o"
        sql &= " left join syscolumns c on c.id = o.id"
        sql &= " inner join systypes t on c.xtype = t.xusertype"
        ' The chosen name goes in as a parameter and is matched as listed, whatever its owner, so
        ' names with spaces or dots still match. A procedure without parameters returns no rows,
        ' leaving the result empty.
        sql &= " where o.name = @sp and OBJECTPROPERTY(o.id, N'IsProcedure') = 1"
        cnn = New SqlConnection
        cmd = New SqlCommand
        cnn.ConnectionString = DB.ConnectionString("", 認証.none, "", "", cboDB.Text)
        Try
            cnn.Open()
            With cmd
                .CommandText = sql
                .CommandType = CommandType.Text
                .Connection = cnn
                .Parameters.AddWithValue("@sp", cboTABLE.Text)
                rd = .ExecuteReader
            End With

            While rd.Read
                ' Each row passes the template plus procedure name, parameter name, type and size,
                ' in that order, and the formatted line ends with CRLF.
                wk &= 置換(txtFmt.Text, GetDbNull(rd("TBL"), "", "", True), GetDbNull(rd("FLD"), "", "", True), GetDbNull(rd("TYP"), "", "", True), GetDbNull(rd("FLDSIZE"), "", "", True)) & vbCrLf
            End While
            rd.Close()
            cnn.Close()
        Catch appError As Exception
            MsgBox(appError.Message, MsgBoxStyle.Exclamation + MsgBoxStyle.OKOnly, "接続エラー")
            If cnn.State <> ConnectionState.Closed Then cnn.Close()
            Me.Cursor = System.Windows.Forms.Cursors.Default
            Exit Sub
        End Try

        txtCopy.Text = wk
        ' Passing True keeps the text on the clipboard after the application exits.
        Clipboard.SetDataObject(wk, True)

        ' デバイス保存 
        DB.ストアード検索 = txtFmt.Text
        SaveSetting("SQLTool", "接続", "ストアード検索", txtFmt.Text)
        ' The last database is saved only after a successful search; Load reads it back into the
        ' selection.
        SaveSetting("SQLTool", "接続", "最終デバイス", cboDB.SelectedItem)

        Me.Cursor = System.Windows.Forms.Cursors.Default

    End Sub

    Private Sub btnFMT_Click(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles btnF1.Click, btnF7.Click, btnF5.Click, btnF4.Click, btnF3.Click, btnF2.Click
        ' DirectCast needs sender to be a Button, which holds for every control in the Handles
        ' list.
        Dim nam As String = DirectCast(sender, Button).Name

        If nam = "btnF1" Then
            ' SelectedText replaces any selected text in the template, or inserts at the caret
            ' when nothing is selected.
            txtFmt.SelectedText = "{SP}"
        ElseIf nam = "btnF2" Then
            txtFmt.SelectedText = "{FIELD}"
        ElseIf nam = "btnF3" Then
            txtFmt.SelectedText = "{TYPE}"
        ElseIf nam = "btnF4" Then
            txtFmt.SelectedText = "{SIZE}"
        ElseIf nam = "btnF5" Then
            txtFmt.SelectedText = "{CHARSIZE()}"
        ElseIf nam = "btnF6" Then
            txtFmt.SelectedText = "{CHARSIZE}"
        ElseIf nam = "btnF7" Then
            txtFmt.SelectedText = "{TAB}"
        End If
        ' Focus goes back to the template box so the user can keep typing after the token.
        txtFmt.Focus()

    End Sub
End Class
