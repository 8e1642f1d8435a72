Imports SQLTool.main
Imports Xunit

Public Class JobTests
    Private Shared Function Opened(Of T As {Form, New})() As T
        Forms.LogIn()
        Dim form As New T
        form.Show()
        Return form
    End Function

    <Fact>
    Public Sub FieldSearchFillsTheTemplateForEachUserTableWithTheField()
        Using form = Opened(Of frmField)()
            form.cboDB.SelectedItem = "テスト"
            form.txtFld.Text = "ID"
            form.txtFmt.Text = "{TABLE}.{FIELD} {TYPE}{CHARSIZE()}"
            Assert.Empty(Forms.Messages(AddressOf form.btnFind.PerformClick))
            Assert.Equal({"売上 [明細].ID int", "社員.ID int"}, Forms.Lines(form.txtCopy.Text).OrderBy(Function(line) line).ToArray())
            Assert.Equal(form.txtCopy.Text, Clipboard.GetText())
        End Using
        Assert.Equal("{TABLE}.{FIELD} {TYPE}{CHARSIZE()}", GetSetting("SQLTool", "接続", "フィールド検索"))
        Using form = Opened(Of frmField)()
            Assert.Equal("{TABLE}.{FIELD} {TYPE}{CHARSIZE()}", form.txtFmt.Text)
            Assert.Equal("テスト", form.cboDB.SelectedItem)
        End Using
    End Sub

    <Fact>
    Public Sub TableColumnsFillTheTemplateOncePerColumn()
        Using form = Opened(Of frmTABLE)()
            form.cboDB.SelectedItem = "テスト"
            form.cboTABLE.SelectedItem = "社員"
            form.txtFmt.Text = "{TABLE}{TAB}{FIELD} {TYPE}{CHARSIZE} {SIZE}"
            Assert.Empty(Forms.Messages(AddressOf form.btnFind.PerformClick))
            Assert.Equal("社員" & vbTab & "ID int 4" & vbCrLf & "社員" & vbTab & "氏名 nvarchar(50) 50" & vbCrLf & "社員" & vbTab & "部署 varchar(20) 20" & vbCrLf, form.txtCopy.Text)
            Assert.Equal(form.txtCopy.Text, Clipboard.GetText())
        End Using
        Using form = Opened(Of frmTABLE)()
            Assert.Equal("{TABLE}{TAB}{FIELD} {TYPE}{CHARSIZE} {SIZE}", form.txtFmt.Text)
            Assert.Equal({"テスト", "社員"}, {form.cboDB.SelectedItem, form.cboTABLE.SelectedItem})
        End Using
    End Sub

    <Fact>
    Public Sub ProcedureParametersFillTheTemplateOncePerParameter()
        Using form = Opened(Of frmSP)()
            form.cboDB.SelectedItem = "テスト"
            form.cboTABLE.SelectedItem = "社員検索"
            form.txtFmt.Text = "{SP} {FIELD} {TYPE}{CHARSIZE()}"
            Assert.Empty(Forms.Messages(AddressOf form.btnFind.PerformClick))
            Assert.Equal({"社員検索 @部署 varchar(20)", "社員検索 @件数 int"}, Forms.Lines(form.txtCopy.Text))
            Assert.Equal(form.txtCopy.Text, Clipboard.GetText())
        End Using
        Using form = Opened(Of frmSP)()
            Assert.Equal("{SP} {FIELD} {TYPE}{CHARSIZE()}", form.txtFmt.Text)
            Assert.Equal("テスト", form.cboDB.SelectedItem)
        End Using
    End Sub

    <Fact>
    Public Sub ViewColumnsFillTheTemplateOncePerColumn()
        Using form = Opened(Of frmVIEW)()
            form.cboDB.SelectedItem = "テスト"
            Assert.Equal({"社員一覧"}, form.cboTABLE.Items.Cast(Of String).ToArray())
            form.cboTABLE.SelectedItem = "社員一覧"
            form.txtFmt.Text = "{VIEW} {FIELD} {TYPE}{CHARSIZE()} {SIZE}"
            Assert.Empty(Forms.Messages(AddressOf form.btnFind.PerformClick))
            Assert.Equal({"社員一覧 ID int 4", "社員一覧 氏名 nvarchar(50) 50", "社員一覧 部署名 nchar(10) 10"}, Forms.Lines(form.txtCopy.Text))
            Assert.Equal(form.txtCopy.Text, Clipboard.GetText())
        End Using
        Using form = Opened(Of frmVIEW)()
            Assert.Equal("{VIEW} {FIELD} {TYPE}{CHARSIZE()} {SIZE}", form.txtFmt.Text)
            Assert.Equal("テスト", form.cboDB.SelectedItem)
        End Using
    End Sub

    <Fact>
    Public Sub TableDocumentDescribesTheTickedTables()
        Dim folder = IO.Directory.CreateDirectory(IO.Path.Combine(IO.Path.GetTempPath(), IO.Path.GetRandomFileName())).FullName
        ChDir(folder)
        Using form = Opened(Of frmDOC)()
            form.cboDB.SelectedItem = "テスト"
            form.btnAllSelect.PerformClick()
            Assert.Equal(form.chkList.Items.Count, form.chkList.CheckedItems.Count)
            form.chkList.SetItemChecked(form.chkList.Items.IndexOf("部署"), False)
            Assert.Empty(Forms.Messages(AddressOf form.btnFind.PerformClick))
            Assert.False(form.ProgressBar.Visible)
        End Using
        Dim tab = vbTab
        Assert.Equal({"社員", $"フィールド名{tab}フィールドタイプ{tab}フィールドサイズ", $"ID{tab}int{tab}4", $"氏名{tab}nvarchar{tab}50", $"部署{tab}varchar{tab}20",
                      "売上 [明細]", $"フィールド名{tab}フィールドタイプ{tab}フィールドサイズ", $"ID{tab}int{tab}4", $"金額{tab}money{tab}8"},
                     IO.File.ReadAllLines(IO.Path.Combine(folder, "Document1.txt")))
        Assert.Equal("テスト", GetSetting("SQLTool", "接続", "最終デバイス"))
    End Sub
End Class
