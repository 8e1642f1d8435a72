Public Class frmMain

    Public Sub New()
        MyBase.New()

        'この呼び出しは、Windows フォーム デザイナで必要です。
        InitializeComponent()
    End Sub

    Private Sub frmMain_Shown(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles MyBase.Shown
        ' 接続 comes first: the other forms connect with the settings it saves.
        btnLOGIN.PerformClick()
    End Sub

    Private Sub btnForm_Click(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles btnLOGIN.Click, btnField.Click, btnTABLE.Click, btnSP.Click, btnVIEW.Click, btnDOC.Click
        Dim frm As Form
        Select Case CType(sender, Button).Name
            Case "btnLOGIN"
                frm = New frmLOGIN
            Case "btnField"
                frm = New frmField
            Case "btnTABLE"
                frm = New frmTABLE
            Case "btnSP"
                frm = New frmSP
            Case "btnVIEW"
                frm = New frmVIEW
            Case Else
                frm = New frmDOC
        End Select
        frm.ShowDialog(Me)
        frm.Dispose()
    End Sub

End Class
