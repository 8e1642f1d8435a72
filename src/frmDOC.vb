Imports System.Data.SqlClient
Imports Word
Imports SQLTool.main
Public Class frmDOC

	Public Sub New()
		MyBase.New()

		'この呼び出しは、Windows フォーム デザイナで必要です。
		InitializeComponent()

		'InitializeComponent() 呼び出しの後で初期化処理を追加します。
		AddHandler btnFind.Click, AddressOf btnFind_Click
	End Sub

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
    End Sub

    Private Sub btnAllSelect_Click(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles btnAllSelect.Click
        Dim i As Integer
        For i = 0 To chkList.Items.Count - 1
            chkList.SetItemChecked(i, True)
        Next
    End Sub

End Class
