Imports System.Data.SqlClient
Imports Word
Imports SQLTool.main
''' <summary>
''' Form that lists the server's databases, lists the user tables of the chosen one, and writes a
''' Word document holding a heading and a field table for each checked table.
''' </summary>
Public Class frmDOC

	''' <summary>
	''' The find button is wired here with AddHandler instead of a Handles clause, so this one
	''' registration makes btnFind_Click run on each click.
	''' </summary>
	Public Sub New()
		MyBase.New()

		'この呼び出しは、Windows フォーム デザイナで必要です。
		InitializeComponent()

		'InitializeComponent() 呼び出しの後で初期化処理を追加します。
		AddHandler btnFind.Click, AddressOf btnFind_Click
	End Sub

    ''' <summary>
    ''' Fills cboDB with the database names from master's sysdatabases, sorted by name, then
    ''' preselects the database saved by the last successful find.
    ''' </summary>
    Private Sub frmDOC_Load(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles MyBase.Load
        Dim objSQL As SqlClient.SqlCommand
        Dim objCon As SqlClient.SqlConnection
        Dim objReader As SqlClient.SqlDataReader

        Dim strSQL As String = ""
        strSQL &= "select name"
        strSQL &= " from sysdatabases"
        strSQL &= " order by name"

        objCon = New SqlClient.SqlConnection
        objSQL = New SqlClient.SqlCommand
        ' Server and credentials come from the saved settings in DB; only the database is passed,
        ' master, where sysdatabases lives.
        objCon.ConnectionString = DB.ConnectionString(, , , , "master")
        '// 接続を開く
        objCon.Open()
        With objSQL
            .CommandText = strSQL
            .CommandType = CommandType.Text
            .Connection = objCon
            objReader = objSQL.ExecuteReader
        End With
        '// コンボ初期化
        cboDB.Items.Clear()
        '//
        While objReader.Read
            cboDB.Items.Add(GetDbNull(objReader("name"), "", "", True))
        End While
        objReader.Close()
        objCon.Close()
        ' Selecting an item raises cboDB_SelectedIndexChanged, which loads that database's tables.
        ' The keys match レジストリ.最終デバイス.
        cboDB.SelectedItem = GetSetting("SQLTool", "接続", "最終デバイス", "")
    End Sub

    ''' <summary>
    ''' Runs on each selection change, including the one made at load, and connects to the chosen
    ''' database by its name in cboDB.Text; connection or query errors are shown in a message box
    ''' instead of being raised.
    ''' </summary>
    Private Sub cboDB_SelectedIndexChanged(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles cboDB.SelectedIndexChanged
        ' The list is cleared first so it holds only the newly chosen database's tables.
        chkList.Items.Clear()

        Dim objSQL As SqlClient.SqlCommand
        Dim objCon As SqlClient.SqlConnection
        Dim objReader As SqlClient.SqlDataReader

        Dim strSQL As String = ""
        strSQL &= "select o.name"
        strSQL &= " from sysobjects o"
        ' There is no ORDER BY, so tables appear in the order the server returns them.
        strSQL &= " where OBJECTPROPERTY(o.id, N'IsUserTable') = 1"

        objCon = New SqlClient.SqlConnection
        objSQL = New SqlClient.SqlCommand
        objCon.ConnectionString = DB.ConnectionString(, , , , cboDB.Text)
        '// 接続を開く
        Try
            objCon.Open()
            With objSQL
                .CommandText = strSQL
                .CommandType = CommandType.Text
                .Connection = objCon
                objReader = objSQL.ExecuteReader
            End With
            '//
            While objReader.Read
                chkList.Items.Add(GetDbNull(objReader("name"), "", "", True))
            End While
            objReader.Close()
            objCon.Close()
        Catch appError As Exception
            MsgBox(appError.Message, MsgBoxStyle.Exclamation + MsgBoxStyle.OKOnly, "接続エラー")
            If objCon.State <> ConnectionState.Closed Then objCon.Close()
        End Try
    End Sub

    ''' <summary>
    ''' Requires a database and at least one checked table, then runs one parameterised column query
    ''' per checked table over a single open connection, adding a heading and a three-column Word
    ''' table to a new document for each.
    ''' </summary>
    Private Sub btnFind_Click(ByVal sender As System.Object, ByVal e As System.EventArgs)
        If cboDB.Text = "" Then
            MsgBox("データベースを選択してください。", MsgBoxStyle.Information, "検索")
            cboDB.Focus()
            Exit Sub
        End If
        If chkList.CheckedItems.Count = 0 Then
            MsgBox("テーブルを選択してください。", MsgBoxStyle.Information, "検索")
            chkList.Focus()
            Exit Sub
        End If

        Me.Cursor = Cursors.WaitCursor

        Dim objSQL As SqlClient.SqlCommand
        Dim objCon As SqlClient.SqlConnection
        Dim objReader As SqlClient.SqlDataReader
        Dim objWord As Word.Application
        Dim objDoc As Word.Document
        Dim objRange As Word.Range
        Dim objTable As Word.Table
        Dim strTable As String

        Dim strSQL As String = ""
        strSQL &= "select o.name TBL,c.name FLD,t.name TYP,"
        ' syscolumns.length counts bytes, and the Unicode types use two bytes per character, so
        ' nvarchar(50) has length 100 and FLDSIZE shows 50; other types show their byte length as
        ' stored.
        strSQL &= " (CASE t.name "
        strSQL &= " WHEN 'nvarchar' THEN c.length / 2 "
        strSQL &= " WHEN 'nchar' THEN  c.length / 2 "
        strSQL &= " WHEN 'ntext' THEN  c.length / 2 "
        strSQL &= " ELSE c.length END ) FLDSIZE"
        strSQL &= " from sysobjects o"
        strSQL &= " left join syscolumns c on c.id = o.id"
        ' Joining on xusertype supplies the type name returned as TYP for each column.
        strSQL &= " inner join systypes t on c.xtype = t.xusertype"
        strSQL &= " where o.name = @TableName and OBJECTPROPERTY(o.id, N'IsUserTable') = 1"

        objCon = New SqlClient.SqlConnection
        objSQL = New SqlClient.SqlCommand
        objCon.ConnectionString = DB.ConnectionString(, , , , cboDB.Text)
        '// 接続を開く
        Try
            objCon.Open()
            With objSQL
                .CommandText = strSQL
                .CommandType = CommandType.Text
                .Connection = objCon
                ' The parameter is added once, before the loop; only its value changes per table,
                ' so the same command is reused.
                .Parameters.Add("@TableName", SqlDbType.NVarChar)
            End With
            ' The new Word instance stays hidden until every table has been written, and is made
            ' visible only when no error occurred.
            objWord = New Word.Application
            objDoc = objWord.Documents.Add

            lblName.Visible = True
            ProgressBar.Visible = True
            ProgressBar.Value = 0
            ' Maximum is the count times Step, so each PerformStep marks one table; 4 checked
            ' tables with Step 10 give Maximum 40, reached after the fourth table.
            ProgressBar.Maximum = chkList.CheckedItems.Count * ProgressBar.Step
            For Each strTable In chkList.CheckedItems
                lblName.Text = strTable
                ' Refresh repaints the label at once, because the loop runs on the UI thread and
                ' would otherwise not redraw until it ends.
                lblName.Refresh()
                '// テーブル名と、フィールドごとに一行の表
                objDoc.Content.InsertAfter(strTable & vbCr)
                ' Taking the whole content and collapsing it to its end puts the new table after
                ' the heading just inserted, so tables follow the order of the checked items.
                objRange = objDoc.Content
                objRange.Collapse(Word.WdCollapseDirection.wdCollapseEnd)
                objTable = objDoc.Tables.Add(objRange, 1, 3)
                objTable.Cell(1, 1).Range.Text = "フィールド名"
                objTable.Cell(1, 2).Range.Text = "フィールドタイプ"
                objTable.Cell(1, 3).Range.Text = "フィールドサイズ"
                ' Matched as listed, whatever its owner, as in frmTABLE.
                objSQL.Parameters("@TableName").Value = strTable
                objReader = objSQL.ExecuteReader
                While objReader.Read
                    ' Rows.Add appends at the bottom, so Rows.Count is the index of the new row
                    ' that the next three lines fill.
                    objTable.Rows.Add()
                    objTable.Cell(objTable.Rows.Count, 1).Range.Text = GetDbNull(objReader("FLD"), "", "", True)
                    objTable.Cell(objTable.Rows.Count, 2).Range.Text = GetDbNull(objReader("TYP"), "", "", True)
                    objTable.Cell(objTable.Rows.Count, 3).Range.Text = GetDbNull(objReader("FLDSIZE"), "", "", True)
                End While
                ' The reader must be closed before the next table's ExecuteReader on this
                ' connection, which can hold only one open reader.
                objReader.Close()
                ProgressBar.PerformStep()
            Next
            objCon.Close()
        Catch appError As Exception
            ' After an error the method exits here; Finally still hides the label and progress
            ' bar, but Word is not shown and the database name is not saved.
            MsgBox(appError.Message, MsgBoxStyle.Exclamation + MsgBoxStyle.OKOnly, "接続エラー")
            If objCon.State <> ConnectionState.Closed Then objCon.Close()
            Me.Cursor = Cursors.Default
            Exit Sub
        Finally
            lblName.Visible = False
            ProgressBar.Visible = False
        End Try

        objWord.Visible = True
        ' Saved under the same keys that Load reads, so the next time the form opens this database
        ' is preselected.
        Call SaveSetting("SQLTool", "接続", "最終デバイス", CStr(cboDB.SelectedItem))

        Me.Cursor = Cursors.Default
    End Sub

    ''' <summary>
    ''' Checking every item puts all tables into CheckedItems, which is what the find loop reads.
    ''' </summary>
    Private Sub btnAllSelect_Click(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles btnAllSelect.Click
        Dim i As Integer
        For i = 0 To chkList.Items.Count - 1
            chkList.SetItemChecked(i, True)
        Next
    End Sub

End Class
