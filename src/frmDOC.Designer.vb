Partial Class frmDOC
    Inherits System.Windows.Forms.Form

#Region " Windows フォーム デザイナで生成されたコード "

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

    Friend WithEvents cboDB As System.Windows.Forms.ComboBox
    Friend WithEvents Label4 As System.Windows.Forms.Label
    Friend WithEvents ProgressBar As System.Windows.Forms.ProgressBar
    Friend WithEvents chkList As System.Windows.Forms.CheckedListBox
    Friend WithEvents Label1 As System.Windows.Forms.Label
    Friend WithEvents btnFind As System.Windows.Forms.Button
    Friend WithEvents btnAllSelect As System.Windows.Forms.Button
    Friend WithEvents lblName As System.Windows.Forms.Label
    'メモ: 以下のプロシージャは Windows フォーム デザイナで必要です。
    'Windows フォーム デザイナを使用して変更できます。  
    'コード エディタを使って変更しないでください。
	<System.Diagnostics.DebuggerStepThrough()> Private Sub InitializeComponent()
        Dim resources As System.Resources.ResourceManager = New System.Resources.ResourceManager(GetType(frmDOC))
        Me.cboDB = New System.Windows.Forms.ComboBox
        Me.Label4 = New System.Windows.Forms.Label
        Me.btnFind = New System.Windows.Forms.Button
        Me.Label1 = New System.Windows.Forms.Label
        Me.chkList = New System.Windows.Forms.CheckedListBox
        Me.ProgressBar = New System.Windows.Forms.ProgressBar
        Me.lblName = New System.Windows.Forms.Label
        Me.btnAllSelect = New System.Windows.Forms.Button
        Me.SuspendLayout()
        '
        'cboDB
        '
        Me.cboDB.DropDownStyle = System.Windows.Forms.ComboBoxStyle.DropDownList
        Me.cboDB.Location = New System.Drawing.Point(12, 33)
        Me.cboDB.Name = "cboDB"
        Me.cboDB.Size = New System.Drawing.Size(216, 20)
        Me.cboDB.TabIndex = 1
        '
        'Label4
        '
        Me.Label4.Location = New System.Drawing.Point(12, 13)
        Me.Label4.Name = "Label4"
        Me.Label4.Size = New System.Drawing.Size(120, 16)
        Me.Label4.TabIndex = 0
        Me.Label4.Text = "データベース名："
        Me.Label4.TextAlign = System.Drawing.ContentAlignment.MiddleLeft
        '
        'btnFind
        '
        Me.btnFind.Location = New System.Drawing.Point(404, 29)
        Me.btnFind.Name = "btnFind"
        Me.btnFind.Size = New System.Drawing.Size(128, 40)
        Me.btnFind.TabIndex = 2
        Me.btnFind.Text = "作成"
        '
        'Label1
        '
        Me.Label1.Location = New System.Drawing.Point(12, 65)
        Me.Label1.Name = "Label1"
        Me.Label1.Size = New System.Drawing.Size(84, 16)
        Me.Label1.TabIndex = 3
        Me.Label1.Text = "テーブル名："
        Me.Label1.TextAlign = System.Drawing.ContentAlignment.MiddleLeft
        '
        'chkList
        '
        Me.chkList.Location = New System.Drawing.Point(16, 88)
        Me.chkList.Name = "chkList"
        Me.chkList.Size = New System.Drawing.Size(512, 340)
        Me.chkList.TabIndex = 5
        '
        'ProgressBar
        '
        Me.ProgressBar.Location = New System.Drawing.Point(16, 452)
        Me.ProgressBar.Name = "ProgressBar"
        Me.ProgressBar.Size = New System.Drawing.Size(512, 20)
        Me.ProgressBar.Step = 5
        Me.ProgressBar.TabIndex = 7
        Me.ProgressBar.Visible = False
        '
        'lblName
        '
        Me.lblName.Location = New System.Drawing.Point(16, 436)
        Me.lblName.Name = "lblName"
        Me.lblName.Size = New System.Drawing.Size(512, 16)
        Me.lblName.TabIndex = 6
        Me.lblName.TextAlign = System.Drawing.ContentAlignment.MiddleCenter
        Me.lblName.Visible = False
        '
        'btnAllSelect
        '
        Me.btnAllSelect.Location = New System.Drawing.Point(148, 64)
        Me.btnAllSelect.Name = "btnAllSelect"
        Me.btnAllSelect.Size = New System.Drawing.Size(80, 24)
        Me.btnAllSelect.TabIndex = 4
        Me.btnAllSelect.Text = "すべて選択"
        '
        'frmDOC
        '
        Me.AutoScaleBaseSize = New System.Drawing.Size(5, 12)
        Me.ClientSize = New System.Drawing.Size(546, 474)
        Me.Controls.Add(Me.btnAllSelect)
        Me.Controls.Add(Me.lblName)
        Me.Controls.Add(Me.ProgressBar)
        Me.Controls.Add(Me.chkList)
        Me.Controls.Add(Me.cboDB)
        Me.Controls.Add(Me.Label4)
        Me.Controls.Add(Me.btnFind)
        Me.Controls.Add(Me.Label1)
        Me.FormBorderStyle = System.Windows.Forms.FormBorderStyle.FixedSingle
        Me.Icon = CType(resources.GetObject("$this.Icon"), System.Drawing.Icon)
        Me.MaximizeBox = False
        Me.MinimizeBox = False
        Me.Name = "frmDOC"
        Me.StartPosition = System.Windows.Forms.FormStartPosition.CenterScreen
        Me.Text = "テーブルドキュメント作成"
        Me.ResumeLayout(False)

    End Sub

#End Region

End Class
