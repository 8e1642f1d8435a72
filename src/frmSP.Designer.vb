<Global.Microsoft.VisualBasic.CompilerServices.DesignerGenerated()> _
Partial Class frmSP
    Inherits System.Windows.Forms.Form

    'フォームがコンポーネントの一覧をクリーンアップするために dispose をオーバーライドします。
    <System.Diagnostics.DebuggerNonUserCode()> _
    Protected Overrides Sub Dispose(ByVal disposing As Boolean)
        If disposing AndAlso components IsNot Nothing Then
            components.Dispose()
        End If
        MyBase.Dispose(disposing)
    End Sub

    'Windows フォーム デザイナで必要です。
    Private components As System.ComponentModel.IContainer

    Friend WithEvents Label2 As System.Windows.Forms.Label
    Friend WithEvents btnF5 As System.Windows.Forms.Button
    Friend WithEvents btnF4 As System.Windows.Forms.Button
    Friend WithEvents btnF3 As System.Windows.Forms.Button
    Friend WithEvents btnF2 As System.Windows.Forms.Button
    Friend WithEvents btnF1 As System.Windows.Forms.Button
    Friend WithEvents cboTABLE As System.Windows.Forms.ComboBox
    Friend WithEvents cboDB As System.Windows.Forms.ComboBox
    Friend WithEvents Label4 As System.Windows.Forms.Label
    Friend WithEvents Label3 As System.Windows.Forms.Label
    Friend WithEvents txtCopy As System.Windows.Forms.TextBox
    Friend WithEvents btnFind As System.Windows.Forms.Button
    Friend WithEvents txtFmt As System.Windows.Forms.TextBox
    Friend WithEvents Label1 As System.Windows.Forms.Label
    Friend WithEvents btnF7 As System.Windows.Forms.Button

    'メモ: 以下のプロシージャは Windows フォーム デザイナで必要です。
    'Windows フォーム デザイナを使用して変更できます。  
    'コード エディタを使って変更しないでください。
    <System.Diagnostics.DebuggerStepThrough()> _
    Private Sub InitializeComponent()
        Dim resources As System.Resources.ResourceManager = New System.Resources.ResourceManager(GetType(frmSP))
        Me.Label2 = New System.Windows.Forms.Label
        Me.btnF5 = New System.Windows.Forms.Button
        Me.btnF4 = New System.Windows.Forms.Button
        Me.btnF3 = New System.Windows.Forms.Button
        Me.btnF2 = New System.Windows.Forms.Button
        Me.btnF1 = New System.Windows.Forms.Button
        Me.cboTABLE = New System.Windows.Forms.ComboBox
        Me.cboDB = New System.Windows.Forms.ComboBox
        Me.Label4 = New System.Windows.Forms.Label
        Me.Label3 = New System.Windows.Forms.Label
        Me.txtCopy = New System.Windows.Forms.TextBox
        Me.btnFind = New System.Windows.Forms.Button
        Me.txtFmt = New System.Windows.Forms.TextBox
        Me.Label1 = New System.Windows.Forms.Label
        Me.btnF7 = New System.Windows.Forms.Button
        Me.SuspendLayout()
        '
        'Label2
        '
        Me.Label2.Location = New System.Drawing.Point(21, 242)
        Me.Label2.Name = "Label2"
        Me.Label2.Size = New System.Drawing.Size(72, 18)
        Me.Label2.TabIndex = 13
        Me.Label2.Text = "結果："
        Me.Label2.TextAlign = System.Drawing.ContentAlignment.MiddleLeft
        '
        'btnF5
        '
        Me.btnF5.Location = New System.Drawing.Point(365, 201)
        Me.btnF5.Name = "btnF5"
        Me.btnF5.Size = New System.Drawing.Size(88, 32)
        Me.btnF5.TabIndex = 11
        Me.btnF5.Text = "charのみ括弧付きサイズ"
        '
        'btnF4
        '
        Me.btnF4.Location = New System.Drawing.Point(277, 201)
        Me.btnF4.Name = "btnF4"
        Me.btnF4.Size = New System.Drawing.Size(88, 32)
        Me.btnF4.TabIndex = 10
        Me.btnF4.Text = "フィールドサイズ"
        '
        'btnF3
        '
        Me.btnF3.Location = New System.Drawing.Point(189, 201)
        Me.btnF3.Name = "btnF3"
        Me.btnF3.Size = New System.Drawing.Size(88, 32)
        Me.btnF3.TabIndex = 9
        Me.btnF3.Text = "フィールドタイプ"
        '
        'btnF2
        '
        Me.btnF2.Location = New System.Drawing.Point(101, 201)
        Me.btnF2.Name = "btnF2"
        Me.btnF2.Size = New System.Drawing.Size(88, 32)
        Me.btnF2.TabIndex = 8
        Me.btnF2.Text = "フィールド名"
        '
        'btnF1
        '
        Me.btnF1.Location = New System.Drawing.Point(13, 201)
        Me.btnF1.Name = "btnF1"
        Me.btnF1.Size = New System.Drawing.Size(88, 32)
        Me.btnF1.TabIndex = 7
        Me.btnF1.Text = "ストアード名"
        '
        'cboTABLE
        '
        Me.cboTABLE.DropDownStyle = System.Windows.Forms.ComboBoxStyle.DropDownList
        Me.cboTABLE.Location = New System.Drawing.Point(13, 82)
        Me.cboTABLE.Name = "cboTABLE"
        Me.cboTABLE.Size = New System.Drawing.Size(216, 20)
        Me.cboTABLE.TabIndex = 3
        '
        'cboDB
        '
        Me.cboDB.DropDownStyle = System.Windows.Forms.ComboBoxStyle.DropDownList
        Me.cboDB.Location = New System.Drawing.Point(13, 34)
        Me.cboDB.Name = "cboDB"
        Me.cboDB.Size = New System.Drawing.Size(216, 20)
        Me.cboDB.TabIndex = 1
        '
        'Label4
        '
        Me.Label4.Location = New System.Drawing.Point(13, 14)
        Me.Label4.Name = "Label4"
        Me.Label4.Size = New System.Drawing.Size(120, 16)
        Me.Label4.TabIndex = 0
        Me.Label4.Text = "データベース名："
        Me.Label4.TextAlign = System.Drawing.ContentAlignment.MiddleLeft
        '
        'Label3
        '
        Me.Label3.Location = New System.Drawing.Point(13, 110)
        Me.Label3.Name = "Label3"
        Me.Label3.Size = New System.Drawing.Size(72, 18)
        Me.Label3.TabIndex = 5
        Me.Label3.Text = "書式："
        Me.Label3.TextAlign = System.Drawing.ContentAlignment.MiddleLeft
        '
        'txtCopy
        '
        Me.txtCopy.Location = New System.Drawing.Point(17, 262)
        Me.txtCopy.Multiline = True
        Me.txtCopy.Name = "txtCopy"
        Me.txtCopy.ScrollBars = System.Windows.Forms.ScrollBars.Both
        Me.txtCopy.Size = New System.Drawing.Size(528, 200)
        Me.txtCopy.TabIndex = 14
        Me.txtCopy.Text = ""
        Me.txtCopy.WordWrap = False
        '
        'btnFind
        '
        Me.btnFind.Location = New System.Drawing.Point(405, 30)
        Me.btnFind.Name = "btnFind"
        Me.btnFind.Size = New System.Drawing.Size(128, 40)
        Me.btnFind.TabIndex = 4
        Me.btnFind.Text = "作成"
        '
        'txtFmt
        '
        Me.txtFmt.Location = New System.Drawing.Point(13, 130)
        Me.txtFmt.Multiline = True
        Me.txtFmt.Name = "txtFmt"
        Me.txtFmt.ScrollBars = System.Windows.Forms.ScrollBars.Both
        Me.txtFmt.Size = New System.Drawing.Size(532, 72)
        Me.txtFmt.TabIndex = 6
        Me.txtFmt.Text = "DELETE {TABLE} WHERE {FIELD} = '001'"
        Me.txtFmt.WordWrap = False
        '
        'Label1
        '
        Me.Label1.Location = New System.Drawing.Point(13, 66)
        Me.Label1.Name = "Label1"
        Me.Label1.Size = New System.Drawing.Size(84, 16)
        Me.Label1.TabIndex = 2
        Me.Label1.Text = "ストアード名："
        Me.Label1.TextAlign = System.Drawing.ContentAlignment.MiddleLeft
        '
        'btnF7
        '
        Me.btnF7.Location = New System.Drawing.Point(453, 201)
        Me.btnF7.Name = "btnF7"
        Me.btnF7.Size = New System.Drawing.Size(88, 32)
        Me.btnF7.TabIndex = 12
        Me.btnF7.Text = "TAB"
        '
        'frmSP
        '
        Me.AutoScaleBaseSize = New System.Drawing.Size(5, 12)
        Me.ClientSize = New System.Drawing.Size(558, 476)
        Me.Controls.Add(Me.btnF7)
        Me.Controls.Add(Me.Label2)
        Me.Controls.Add(Me.btnF5)
        Me.Controls.Add(Me.btnF4)
        Me.Controls.Add(Me.btnF3)
        Me.Controls.Add(Me.btnF2)
        Me.Controls.Add(Me.btnF1)
        Me.Controls.Add(Me.cboTABLE)
        Me.Controls.Add(Me.cboDB)
        Me.Controls.Add(Me.Label4)
        Me.Controls.Add(Me.Label3)
        Me.Controls.Add(Me.txtCopy)
        Me.Controls.Add(Me.btnFind)
        Me.Controls.Add(Me.txtFmt)
        Me.Controls.Add(Me.Label1)
        Me.FormBorderStyle = System.Windows.Forms.FormBorderStyle.FixedSingle
        Me.Icon = CType(resources.GetObject("$this.Icon"), System.Drawing.Icon)
        Me.MaximizeBox = False
        Me.MinimizeBox = False
        Me.Name = "frmSP"
        Me.StartPosition = System.Windows.Forms.FormStartPosition.CenterScreen
        Me.Text = "ストアード情報取得"
        Me.ResumeLayout(False)

    End Sub

End Class
