Partial Public Class frmLOGIN
    Inherits System.Windows.Forms.Form

#Region " Windows フォーム デザイナ で生成されたコード "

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

    Friend WithEvents Label1 As System.Windows.Forms.Label
    Friend WithEvents Label2 As System.Windows.Forms.Label
    Friend WithEvents Label3 As System.Windows.Forms.Label
    Friend WithEvents Label4 As System.Windows.Forms.Label
    Friend WithEvents btnCancel As System.Windows.Forms.Button
    Friend WithEvents btnConnect As System.Windows.Forms.Button
    Friend WithEvents cboSQLServer As System.Windows.Forms.ComboBox
    Friend WithEvents Timer1 As System.Windows.Forms.Timer
    Friend WithEvents optWIN認証 As System.Windows.Forms.RadioButton
    Friend WithEvents optSQL認証 As System.Windows.Forms.RadioButton
    Friend WithEvents txtユーザー As System.Windows.Forms.TextBox
    Friend WithEvents txtパスワード As System.Windows.Forms.TextBox
    '注意: 以下のプロシージャは Windows フォーム デザイナで必要です。
    'Windows フォーム デザイナを使用して変更できます。  
    'コード エディタを使って修正しないでください。
    <System.Diagnostics.DebuggerStepThrough()> Private Sub InitializeComponent()
        Me.components = New System.ComponentModel.Container
        Dim resources As System.Resources.ResourceManager = New System.Resources.ResourceManager(GetType(frmLOGIN))
        Me.btnConnect = New System.Windows.Forms.Button
        Me.Label1 = New System.Windows.Forms.Label
        Me.Label2 = New System.Windows.Forms.Label
        Me.optWIN認証 = New System.Windows.Forms.RadioButton
        Me.optSQL認証 = New System.Windows.Forms.RadioButton
        Me.Label3 = New System.Windows.Forms.Label
        Me.Label4 = New System.Windows.Forms.Label
        Me.txtユーザー = New System.Windows.Forms.TextBox
        Me.txtパスワード = New System.Windows.Forms.TextBox
        Me.cboSQLServer = New System.Windows.Forms.ComboBox
        Me.btnCancel = New System.Windows.Forms.Button
        Me.Timer1 = New System.Windows.Forms.Timer(Me.components)
        Me.SuspendLayout()
        '
        'btnConnect
        '
        Me.btnConnect.Location = New System.Drawing.Point(42, 196)
        Me.btnConnect.Name = "btnConnect"
        Me.btnConnect.Size = New System.Drawing.Size(132, 32)
        Me.btnConnect.TabIndex = 9
        Me.btnConnect.Text = "接続"
        '
        'Label1
        '
        Me.Label1.Location = New System.Drawing.Point(48, 20)
        Me.Label1.Name = "Label1"
        Me.Label1.Size = New System.Drawing.Size(84, 16)
        Me.Label1.TabIndex = 0
        Me.Label1.Text = "SQL Server(&S):"
        '
        'Label2
        '
        Me.Label2.Location = New System.Drawing.Point(8, 64)
        Me.Label2.Name = "Label2"
        Me.Label2.Size = New System.Drawing.Size(124, 12)
        Me.Label2.TabIndex = 2
        Me.Label2.Text = "接続に使用する認証:"
        '
        'optWIN認証
        '
        Me.optWIN認証.Location = New System.Drawing.Point(36, 88)
        Me.optWIN認証.Name = "optWIN認証"
        Me.optWIN認証.Size = New System.Drawing.Size(136, 16)
        Me.optWIN認証.TabIndex = 3
        Me.optWIN認証.Text = "Windows 認証(&W):"
        '
        'optSQL認証
        '
        Me.optSQL認証.Location = New System.Drawing.Point(36, 108)
        Me.optSQL認証.Name = "optSQL認証"
        Me.optSQL認証.Size = New System.Drawing.Size(136, 16)
        Me.optSQL認証.TabIndex = 4
        Me.optSQL認証.Text = "SQLServer 認証(&Q):"
        '
        'Label3
        '
        Me.Label3.Location = New System.Drawing.Point(48, 136)
        Me.Label3.Name = "Label3"
        Me.Label3.Size = New System.Drawing.Size(84, 12)
        Me.Label3.TabIndex = 5
        Me.Label3.Text = "ログイン名(&L):"
        '
        'Label4
        '
        Me.Label4.Location = New System.Drawing.Point(48, 160)
        Me.Label4.Name = "Label4"
        Me.Label4.Size = New System.Drawing.Size(84, 12)
        Me.Label4.TabIndex = 7
        Me.Label4.Text = "パスワード(&P):"
        '
        'txtユーザー
        '
        Me.txtユーザー.Location = New System.Drawing.Point(140, 132)
        Me.txtユーザー.Name = "txtユーザー"
        Me.txtユーザー.Size = New System.Drawing.Size(232, 19)
        Me.txtユーザー.TabIndex = 6
        Me.txtユーザー.Text = "sa"
        '
        'txtパスワード
        '
        Me.txtパスワード.Location = New System.Drawing.Point(140, 156)
        Me.txtパスワード.Name = "txtパスワード"
        Me.txtパスワード.PasswordChar = Global.Microsoft.VisualBasic.ChrW(9679)
        Me.txtパスワード.Size = New System.Drawing.Size(232, 19)
        Me.txtパスワード.TabIndex = 8
        Me.txtパスワード.Text = ""
        '
        'cboSQLServer
        '
        Me.cboSQLServer.Location = New System.Drawing.Point(140, 16)
        Me.cboSQLServer.Name = "cboSQLServer"
        Me.cboSQLServer.Size = New System.Drawing.Size(232, 20)
        Me.cboSQLServer.Sorted = True
        Me.cboSQLServer.TabIndex = 1
        '
        'btnCancel
        '
        Me.btnCancel.Location = New System.Drawing.Point(210, 196)
        Me.btnCancel.Name = "btnCancel"
        Me.btnCancel.Size = New System.Drawing.Size(132, 32)
        Me.btnCancel.TabIndex = 10
        Me.btnCancel.Text = "キャンセル"
        '
        'Timer1
        '
        '
        'frmLOGIN
        '
        Me.AutoScaleBaseSize = New System.Drawing.Size(5, 12)
        Me.ClientSize = New System.Drawing.Size(384, 237)
        Me.ControlBox = False
        Me.Controls.Add(Me.btnCancel)
        Me.Controls.Add(Me.cboSQLServer)
        Me.Controls.Add(Me.txtパスワード)
        Me.Controls.Add(Me.txtユーザー)
        Me.Controls.Add(Me.Label4)
        Me.Controls.Add(Me.Label3)
        Me.Controls.Add(Me.optSQL認証)
        Me.Controls.Add(Me.optWIN認証)
        Me.Controls.Add(Me.Label2)
        Me.Controls.Add(Me.Label1)
        Me.Controls.Add(Me.btnConnect)
        Me.FormBorderStyle = System.Windows.Forms.FormBorderStyle.FixedToolWindow
        Me.Icon = CType(resources.GetObject("$this.Icon"), System.Drawing.Icon)
        Me.MaximizeBox = False
        Me.MinimizeBox = False
        Me.Name = "frmLOGIN"
        Me.StartPosition = System.Windows.Forms.FormStartPosition.CenterScreen
        Me.Text = "SQL Tool(SQL Server2000用)"
        Me.ResumeLayout(False)

    End Sub

#End Region

End Class
