Imports SQLTool.main
Imports Xunit

' The rules that the template jobs share, checked on every form that follows them.
Public Class RuleTests
    ''' <summary>
    ''' Clicks the form's btnFind and returns the messages shown during the click.
    ''' </summary>
    Private Shared Function Clicked(ByVal form As Form) As List(Of String)
        Return Forms.Messages(AddressOf DirectCast(form.Controls("btnFind"), Button).PerformClick)
    End Function

    <Fact>
    Public Sub CreateWithoutADatabaseSaysSoAndDoesNothingElse()
        Forms.LogIn()
        ' A fresh empty folder as current directory lets the test check at the end that no
        ' document file was written.
        ChDir(IO.Directory.CreateDirectory(IO.Path.Combine(IO.Path.GetTempPath(), IO.Path.GetRandomFileName())).FullName)
        ' The saved database is seeded so the test can show that a click with no database leaves
        ' it unchanged.
        SaveSetting("SQLTool", "接続", "最終デバイス", "テスト")
        For Each form As Form In {New frmField, New frmTABLE, New frmSP, New frmVIEW, New frmDOC}
            Using form
                form.Show()
                DirectCast(form.Controls("cboDB"), ComboBox).SelectedIndex = -1
                ' frmDOC has no txtFmt, so only the template forms get a template whose saving is
                ' checked below.
                If form.Controls.ContainsKey("txtFmt") Then form.Controls("txtFmt").Text = "{FIELD} unsaved"
                Assert.Equal({"検索:データベースを選択してください。"}, Clicked(form))
                ' A missing txtCopy makes Controls return Nothing, so the ?. and If treat it as
                ' empty text.
                Assert.Equal("", If(form.Controls("txtCopy")?.Text, ""))
            End Using
        Next
        Assert.Equal("テスト", GetSetting("SQLTool", "接続", "最終デバイス"))
        ' None of the four template keys may hold the template typed on a form that failed.
        Assert.DoesNotContain("{FIELD} unsaved", {"フィールド検索", "テーブル検索", "ストアード検索", "ビュー検索"}.Select(Function(key) GetSetting("SQLTool", "接続", key)))
        Assert.Empty(IO.Directory.GetFiles(CurDir()))
    End Sub

    <Fact>
    Public Sub AnOfflineDatabaseShowsConnectionErrorAndTheFormStays()
        Forms.LogIn()
        SaveSetting("SQLTool", "接続", "最終デバイス", "テスト")
        For Each form As Form In {New frmField, New frmTABLE, New frmSP, New frmVIEW, New frmDOC}
            Using form
                form.Show()
                Dim cboDB = DirectCast(form.Controls("cboDB"), ComboBox)
                ' Selecting the offline database is what connects on most forms, so the error is
                ' collected from the selection itself.
                Dim shown = Forms.Messages(Sub() cboDB.SelectedItem = "休止")
                ' frmField lists nothing for a database; its 作成 is the first to connect.
                If TypeOf form Is frmField Then shown.AddRange(Clicked(form))
                Assert.StartsWith("接続エラー:Database '休止' cannot be opened because it is offline.", Assert.Single(shown))
                ' After the error the cursor is back to default and the form is still shown.
                Assert.Equal(Cursors.Default, form.Cursor)
                Assert.True(form.Visible)
            End Using
        Next
        Assert.Equal("テスト", GetSetting("SQLTool", "接続", "最終デバイス"))
    End Sub

    <Fact>
    Public Sub CreateWithoutATableSaysSo()
        Forms.LogIn()
        For Each form As Form In {New frmTABLE, New frmSP, New frmVIEW, New frmDOC}
            Using form
                form.Show()
                DirectCast(form.Controls("cboDB"), ComboBox).SelectedItem = "テスト"
                ' frmDOC has no cboTABLE; with nothing ticked it gives the same message.
                If form.Controls.ContainsKey("cboTABLE") Then DirectCast(form.Controls("cboTABLE"), ComboBox).SelectedIndex = -1
                Assert.Equal({"検索:テーブルを選択してください。"}, Clicked(form))
            End Using
        Next
    End Sub

    <Fact>
    Public Sub NamesWithSpacesBracketsOrAnotherOwnerResolve()
        Forms.LogIn()
        ' Each item holds a form, the object to select, a template, and the expected lines joined
        ' by "|", covering names with spaces, brackets or another owner.
        For Each item In {({New frmTABLE, "売上 [明細]", "{TABLE}:{FIELD}", "売上 [明細]:ID|売上 [明細]:金額"}), ({New frmSP, "部署 一覧", "{SP}:{FIELD} {TYPE}{CHARSIZE()}", "部署 一覧:@部署名 nchar(10)"}),
                          ({New frmTABLE, "住所", "{TABLE}:{FIELD}", "住所:氏名|住所:住所"}), ({New frmSP, "住所検索", "{SP}:{FIELD}", "住所検索:@住所"})}
            Using form As Form = item(0)
                form.Show()
                DirectCast(form.Controls("cboDB"), ComboBox).SelectedItem = "テスト"
                DirectCast(form.Controls("cboTABLE"), ComboBox).SelectedItem = item(1)
                form.Controls("txtFmt").Text = item(2)
                Assert.Empty(Clicked(form))
                Assert.Equal(Split(item(3), "|"), Forms.Lines(form.Controls("txtCopy").Text))
            End Using
        Next
    End Sub

    <Fact>
    Public Sub PlaceholderButtonsInsertAtTheCaret()
        Forms.LogIn()
        For Each item In {({New frmField, "{TABLE}"}), ({New frmTABLE, "{TABLE}"}), ({New frmSP, "{SP}"}), ({New frmVIEW, "{VIEW}"})}
            Using form As Form = item(0)
                form.Show()
                Dim txtFmt = DirectCast(form.Controls("txtFmt"), TextBox)
                txtFmt.Text = "<>"
                For Each name In {"btnF1", "btnF2", "btnF3", "btnF4", "btnF5", "btnF7"}
                    ' The caret goes back before ">" on each click, so the placeholders land in
                    ' click order; btnF1 inserts the form's own name placeholder, e.g. {SP} on
                    ' frmSP.
                    txtFmt.Select(txtFmt.Text.Length - 1, 0)
                    DirectCast(form.Controls(name), Button).PerformClick()
                Next
                Assert.Equal("<" & item(1) & "{FIELD}{TYPE}{SIZE}{CHARSIZE()}{TAB}>", txtFmt.Text)
            End Using
        Next
    End Sub
End Class
