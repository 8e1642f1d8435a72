Partial Public Class frmMain
    Inherits System.Windows.Forms.Form

    'フォームがコンポーネントの一覧をクリーンアップするために dispose をオーバーライドします。
    Protected Overloads Overrides Sub Dispose(ByVal disposing As Boolean)
        If disposing Then
            If Not (components Is Nothing) Then
                components.Dispose()
            End If
        End If
        MyBase.Dispose(disposing)
    End Sub

    'Windows フォーム デザイナで必要です。
    Private components As System.ComponentModel.IContainer

    Friend WithEvents btnLOGIN As System.Windows.Forms.Button
    Friend WithEvents btnField As System.Windows.Forms.Button
    Friend WithEvents btnTABLE As System.Windows.Forms.Button
    Friend WithEvents btnSP As System.Windows.Forms.Button
    Friend WithEvents btnVIEW As System.Windows.Forms.Button
    Friend WithEvents btnDOC As System.Windows.Forms.Button
    <System.Diagnostics.DebuggerStepThrough()> Private Sub InitializeComponent()
        Me.btnLOGIN = New System.Windows.Forms.Button
        Me.btnField = New System.Windows.Forms.Button
        Me.btnTABLE = New System.Windows.Forms.Button
        Me.btnSP = New System.Windows.Forms.Button
        Me.btnVIEW = New System.Windows.Forms.Button
        Me.btnDOC = New System.Windows.Forms.Button
        Me.SuspendLayout()
        '
        'btnLOGIN
        '
        Me.btnLOGIN.Location = New System.Drawing.Point(16, 16)
        Me.btnLOGIN.Name = "btnLOGIN"
        Me.btnLOGIN.Size = New System.Drawing.Size(200, 32)
        Me.btnLOGIN.TabIndex = 0
        Me.btnLOGIN.Text = "接続"
        '
        'btnField
        '
        Me.btnField.Location = New System.Drawing.Point(16, 56)
        Me.btnField.Name = "btnField"
        Me.btnField.Size = New System.Drawing.Size(200, 32)
        Me.btnField.TabIndex = 1
        Me.btnField.Text = "フィールド検索"
        '
        'btnTABLE
        '
        Me.btnTABLE.Location = New System.Drawing.Point(16, 96)
        Me.btnTABLE.Name = "btnTABLE"
        Me.btnTABLE.Size = New System.Drawing.Size(200, 32)
        Me.btnTABLE.TabIndex = 2
        Me.btnTABLE.Text = "テーブル情報取得"
        '
        'btnSP
        '
        Me.btnSP.Location = New System.Drawing.Point(16, 136)
        Me.btnSP.Name = "btnSP"
        Me.btnSP.Size = New System.Drawing.Size(200, 32)
        Me.btnSP.TabIndex = 3
        Me.btnSP.Text = "ストアード情報取得"
        '
        'btnVIEW
        '
        Me.btnVIEW.Location = New System.Drawing.Point(16, 176)
        Me.btnVIEW.Name = "btnVIEW"
        Me.btnVIEW.Size = New System.Drawing.Size(200, 32)
        Me.btnVIEW.TabIndex = 4
        Me.btnVIEW.Text = "ビュー情報取得"
        '
        'btnDOC
        '
        Me.btnDOC.Location = New System.Drawing.Point(16, 216)
        Me.btnDOC.Name = "btnDOC"
        Me.btnDOC.Size = New System.Drawing.Size(200, 32)
        Me.btnDOC.TabIndex = 5
        Me.btnDOC.Text = "テーブルドキュメント作成"
        '
        'frmMain
        '
        Me.AutoScaleBaseSize = New System.Drawing.Size(5, 12)
        Me.ClientSize = New System.Drawing.Size(232, 264)
        Me.Controls.Add(Me.btnLOGIN)
        Me.Controls.Add(Me.btnField)
        Me.Controls.Add(Me.btnTABLE)
        Me.Controls.Add(Me.btnSP)
        Me.Controls.Add(Me.btnVIEW)
        Me.Controls.Add(Me.btnDOC)
        Me.FormBorderStyle = System.Windows.Forms.FormBorderStyle.FixedSingle
        Me.MaximizeBox = False
        Me.Name = "frmMain"
        Me.StartPosition = System.Windows.Forms.FormStartPosition.CenterScreen
        Me.Text = "SQL Tool"
        Me.ResumeLayout(False)

    End Sub

End Class
