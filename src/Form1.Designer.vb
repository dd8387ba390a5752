<Global.Microsoft.VisualBasic.CompilerServices.DesignerGenerated()> _
Partial Class Form1
    Inherits System.Windows.Forms.Form

    'フォームがコンポーネントの一覧をクリーンアップするために dispose をオーバーライドします。
    <System.Diagnostics.DebuggerNonUserCode()> _
    Protected Overrides Sub Dispose(ByVal disposing As Boolean)
        If disposing AndAlso components IsNot Nothing Then
            components.Dispose()
        End If
        MyBase.Dispose(disposing)
    End Sub

    'Windows フォーム デザイナーで必要です。
    Private components As System.ComponentModel.IContainer

    Friend WithEvents TextBox1 As System.Windows.Forms.TextBox
    Friend WithEvents btnInst As System.Windows.Forms.Button
    Friend WithEvents btnCan As System.Windows.Forms.Button

    'メモ: 以下のプロシージャは Windows フォーム デザイナーで必要です。
    'Windows フォーム デザイナーを使用して変更できます。  
    'コード エディターを使って変更しないでください。
    <System.Diagnostics.DebuggerStepThrough()> _
    Private Sub InitializeComponent()
        Dim resources As System.ComponentModel.ComponentResourceManager = New System.ComponentModel.ComponentResourceManager(GetType(Form1))
        Me.btnInst = New System.Windows.Forms.Button
        Me.btnCan = New System.Windows.Forms.Button
        Me.TextBox1 = New System.Windows.Forms.TextBox
        Me.SuspendLayout()
        '
        'btnInst
        '
        Me.btnInst.Location = New System.Drawing.Point(776, 48)
        Me.btnInst.Name = "btnInst"
        Me.btnInst.Size = New System.Drawing.Size(104, 40)
        Me.btnInst.TabIndex = 0
        Me.btnInst.Text = "インストール"
        '
        'btnCan
        '
        Me.btnCan.Location = New System.Drawing.Point(776, 144)
        Me.btnCan.Name = "btnCan"
        Me.btnCan.Size = New System.Drawing.Size(104, 40)
        Me.btnCan.TabIndex = 1
        Me.btnCan.Text = "終　了"
        '
        'TextBox1
        '
        Me.TextBox1.BorderStyle = System.Windows.Forms.BorderStyle.None
        Me.TextBox1.Font = New System.Drawing.Font("MS UI Gothic", 11.25!, System.Drawing.FontStyle.Regular, System.Drawing.GraphicsUnit.Point, CType(128, Byte))
        Me.TextBox1.Location = New System.Drawing.Point(32, 16)
        Me.TextBox1.Multiline = True
        Me.TextBox1.Name = "TextBox1"
        Me.TextBox1.ReadOnly = True
        Me.TextBox1.Size = New System.Drawing.Size(736, 334)
        Me.TextBox1.TabIndex = 2
        Me.TextBox1.Text = resources.GetString("TextBox1.Text")
        '
        'Form1
        '
        Me.AutoScaleBaseSize = New System.Drawing.Size(8, 16)
        Me.ClientSize = New System.Drawing.Size(904, 482)
        Me.Controls.Add(Me.TextBox1)
        Me.Controls.Add(Me.btnCan)
        Me.Controls.Add(Me.btnInst)
        Me.Font = New System.Drawing.Font("MS UI Gothic", 12.0!, System.Drawing.FontStyle.Bold, System.Drawing.GraphicsUnit.Point, CType(128, Byte))
        Me.Name = "Form1"
        Me.Text = "E START アプリの自動インストール V2"
        Me.ResumeLayout(False)
        Me.PerformLayout()

    End Sub

End Class
