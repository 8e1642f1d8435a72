Imports Xunit

''' <summary>
''' Tests that starting the main form shows the login with saved settings and that each button opens
''' its form.
''' </summary>
Public Class StartTests
    <Fact>
    Public Sub StartShowsLoginWithSavedSettingsAndEachFormOpens()
        Forms.LogIn()
        Dim opened As New List(Of String)
        Dim seen As String() = Nothing
        ' The timer runs inside the message loop, recording every form other than frmMain, closing
        ' job forms and cancelling the login after reading its fields.
        Dim timer As New Timer With {.Interval = 200}
        AddHandler timer.Tick, Sub()
                                   For Each form In Application.OpenForms.Cast(Of Form).Where(Function(f) Not TypeOf f Is frmMain).ToList()
                                       opened.Add(form.Name)
                                       Dim login = TryCast(form, frmLOGIN)
                                       If login Is Nothing Then
                                           form.Close()
                                       Else
                                           ' VB's CInt(True) is -1, so a ticked Windows option
                                           ' gives 1 and a ticked SQL option gives 2, matching the
                                           ' saved 認証 values.
                                           seen = {login.cboSQLServer.Text, CStr(-CInt(login.optWIN認証.Checked) - 2 * CInt(login.optSQL認証.Checked)), login.txtユーザー.Text, login.txtパスワード.Text}
                                           login.btnCancel.PerformClick()
                                       End If
                                   Next
                               End Sub
        timer.Start()
        Using main As New frmMain
            main.Show()
            ' Pumping first lets the timer handle the login before the buttons are clicked.
            Forms.Pump(1000)
            For Each button In {main.btnField, main.btnTABLE, main.btnSP, main.btnVIEW, main.btnDOC}
                button.PerformClick()
            Next
            Assert.True(main.Visible)
        End Using
        timer.Dispose()
        ' The login comes first, then each form in the order its button was clicked.
        Assert.Equal({"frmLOGIN", "frmField", "frmTABLE", "frmSP", "frmVIEW", "frmDOC"}, opened)
        Assert.Equal({GetSetting("SQLTool", "接続", "SQLServer"), GetSetting("SQLTool", "接続", "認証"), GetSetting("SQLTool", "接続", "ユーザー"), Forms.Password}, seen)
    End Sub
End Class
