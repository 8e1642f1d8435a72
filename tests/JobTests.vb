Imports SQLTool.main
Imports Xunit

''' <summary>
''' Tests that each job form fills its template from the テスト database, copies the result, and
''' remembers its template and combo choices on the next form.
''' </summary>
Public Class JobTests
    ''' <summary>
    ''' Calls Forms.LogIn before creating and showing a new form of type T, so the form starts
    ''' connected; the caller owns the form and disposes it.
    ''' </summary>
    Private Shared Function Opened(Of T As {Form, New})() As T
        Forms.LogIn()
        Dim form As New T
        form.Show()
        Return form
    End Function

    ' Fills template on a new form of type T for the database テスト and what choose picks; the
    ' result goes to the clipboard, and the next form restores the template and the combos kept.
    Private Shared Function Filled(Of T As {Form, New})(ByVal template As String, ByVal choose As Action(Of T), ParamArray kept As String()) As String()
        Dim result As String
        Dim chosen As Object()
        Using form = Opened(Of T)()
            DirectCast(form.Controls("cboDB"), ComboBox).SelectedItem = "テスト"
            choose(form)
            form.Controls("txtFmt").Text = template
            ' Clicking btnFind must raise no message, and the text in txtCopy must equal the
            ' clipboard text afterwards.
            Assert.Empty(Forms.Messages(AddressOf DirectCast(form.Controls("btnFind"), Button).PerformClick))
            result = form.Controls("txtCopy").Text
            Assert.Equal(result, Clipboard.GetText())
            ' The kept combos' selections are read before the first form is disposed, so the
            ' second form can be compared against them.
            chosen = kept.Select(Function(name) DirectCast(form.Controls(name), ComboBox).SelectedItem).ToArray()
        End Using
        ' A fresh form of the same type proves that the template and the kept selections survive
        ' closing the first form.
        Using form = Opened(Of T)()
            Assert.Equal(template, form.Controls("txtFmt").Text)
            Assert.Equal(chosen, kept.Select(Function(name) DirectCast(form.Controls(name), ComboBox).SelectedItem).ToArray())
        End Using
        Return Forms.Lines(result)
    End Function

    <Fact>
    Public Sub FieldSearchFillsTheTemplateForEachUserTableWithTheField()
        Dim lines = Filled(Of frmField)("{TABLE}.{FIELD} {TYPE}{CHARSIZE()}", Sub(form) form.txtFld.Text = "ID", "cboDB")
        ' The lines are sorted before comparing, because the order of tables is not part of the
        ' rule being tested.
        Assert.Equal({"売上 [明細].ID int", "社員.ID int"}, lines.OrderBy(Function(line) line).ToArray())
        ' The template is saved under the フィールド検索 key, which is what lets the next form restore
        ' it.
        Assert.Equal("{TABLE}.{FIELD} {TYPE}{CHARSIZE()}", GetSetting("SQLTool", "接続", "フィールド検索"))
    End Sub

    <Fact>
    Public Sub TableColumnsFillTheTemplateOncePerColumn()
        Dim lines = Filled(Of frmTABLE)("{TABLE}{TAB}{FIELD} {TYPE}{CHARSIZE} {SIZE}", Sub(form) form.cboTABLE.SelectedItem = "社員", "cboDB", "cboTABLE")
        ' {TYPE}{CHARSIZE} adds a size only to character types and {SIZE} always prints it, so int
        ' gives "int 4" while nvarchar gives "nvarchar(50) 50".
        Assert.Equal({"社員" & vbTab & "ID int 4", "社員" & vbTab & "氏名 nvarchar(50) 50", "社員" & vbTab & "部署 varchar(20) 20"}, lines)
    End Sub

    <Fact>
    Public Sub ProcedureParametersFillTheTemplateOncePerParameter()
        Dim lines = Filled(Of frmSP)("{SP} {FIELD} {TYPE}{CHARSIZE()}", Sub(form) form.cboTABLE.SelectedItem = "社員検索", "cboDB")
        Assert.Equal({"社員検索 @部署 varchar(20)", "社員検索 @件数 int"}, lines)
    End Sub

    <Fact>
    Public Sub ViewColumnsFillTheTemplateOncePerColumn()
        Dim lines = Filled(Of frmVIEW)("{VIEW} {FIELD} {TYPE}{CHARSIZE()} {SIZE}",
                                      Sub(form)
                                          ' Only 社員一覧 is offered, so the list holds views and not
                                          ' tables.
                                          Assert.Equal({"社員一覧"}, form.cboTABLE.Items.Cast(Of String).ToArray())
                                          form.cboTABLE.SelectedItem = "社員一覧"
                                      End Sub, "cboDB")
        Assert.Equal({"社員一覧 ID int 4", "社員一覧 氏名 nvarchar(50) 50", "社員一覧 部署名 nchar(10) 10"}, lines)
    End Sub

    <Fact>
    Public Sub TableDocumentDescribesTheTickedTables()
        ' A new empty temp folder becomes the current directory, because the document is read back
        ' from Document1.txt in it.
        Dim folder = IO.Directory.CreateDirectory(IO.Path.Combine(IO.Path.GetTempPath(), IO.Path.GetRandomFileName())).FullName
        ChDir(folder)
        Using form = Opened(Of frmDOC)()
            form.cboDB.SelectedItem = "テスト"
            form.btnAllSelect.PerformClick()
            Assert.Equal(form.chkList.Items.Count, form.chkList.CheckedItems.Count)
            ' Unticking 部署 after selecting all leaves it out of the document, which is why the
            ' expected text has only 社員, 売上 [明細] and 住所, each followed by a header row and one row
            ' per column.
            form.chkList.SetItemChecked(form.chkList.Items.IndexOf("部署"), False)
            Assert.Empty(Forms.Messages(AddressOf form.btnFind.PerformClick))
            Assert.False(form.ProgressBar.Visible)
        End Using
        Dim tab = vbTab
        Assert.Equal({"社員", $"フィールド名{tab}フィールドタイプ{tab}フィールドサイズ", $"ID{tab}int{tab}4", $"氏名{tab}nvarchar{tab}50", $"部署{tab}varchar{tab}20",
                      "売上 [明細]", $"フィールド名{tab}フィールドタイプ{tab}フィールドサイズ", $"ID{tab}int{tab}4", $"金額{tab}money{tab}8",
                      "住所", $"フィールド名{tab}フィールドタイプ{tab}フィールドサイズ", $"氏名{tab}nvarchar{tab}20", $"住所{tab}nvarchar{tab}100"},
                     IO.File.ReadAllLines(IO.Path.Combine(folder, "Document1.txt")))
        ' The chosen database is saved under 最終デバイス.
        Assert.Equal("テスト", GetSetting("SQLTool", "接続", "最終デバイス"))
    End Sub
End Class
