<Global.Microsoft.VisualBasic.CompilerServices.DesignerGenerated()> Partial Class Form1
    Inherits System.Windows.Forms.Form

    'Form は dispose をオーバーライドしてコンポーネントの一覧をクリーンアップします。
    <System.Diagnostics.DebuggerNonUserCode()> _
    Protected Overrides Sub Dispose(ByVal disposing As Boolean)
        If disposing AndAlso components IsNot Nothing Then
            components.Dispose()
        End If
        MyBase.Dispose(disposing)
    End Sub

    'Windows フォーム デザイナーで必要です。
    Private components As System.ComponentModel.IContainer

    'メモ: 以下のプロシージャは Windows フォーム デザイナーで必要です。
    'Windows フォーム デザイナーを使用して変更できます。  
    'コード エディターを使って変更しないでください。
    <System.Diagnostics.DebuggerStepThrough()> _
    Private Sub InitializeComponent()
        Me.components = New System.ComponentModel.Container
        Dim resources As System.ComponentModel.ComponentResourceManager = New System.ComponentModel.ComponentResourceManager(GetType(Form1))
        Me.btnConnect = New System.Windows.Forms.Button
        Me.txtConString = New System.Windows.Forms.TextBox
        Me.txtList = New System.Windows.Forms.TextBox
        Me.btnExec = New System.Windows.Forms.Button
        Me.txtSQL = New System.Windows.Forms.TextBox
        Me.btnClose = New System.Windows.Forms.Button
        Me.txtSList = New System.Windows.Forms.TextBox
        Me.Label1 = New System.Windows.Forms.Label
        Me.Label2 = New System.Windows.Forms.Label
        Me.Label3 = New System.Windows.Forms.Label
        Me.Label4 = New System.Windows.Forms.Label
        Me.Label5 = New System.Windows.Forms.Label
        Me.DataGridView1 = New System.Windows.Forms.DataGridView
        Me.BindingSource1 = New System.Windows.Forms.BindingSource(Me.components)
        Me.btnUpdate = New System.Windows.Forms.Button
        Me.chkKey = New System.Windows.Forms.CheckBox
        Me.txtKList = New System.Windows.Forms.TextBox
        CType(Me.DataGridView1, System.ComponentModel.ISupportInitialize).BeginInit()
        CType(Me.BindingSource1, System.ComponentModel.ISupportInitialize).BeginInit()
        Me.SuspendLayout()
        '
        'btnConnect
        '
        Me.btnConnect.Location = New System.Drawing.Point(220, 73)
        Me.btnConnect.Name = "btnConnect"
        Me.btnConnect.Size = New System.Drawing.Size(120, 24)
        Me.btnConnect.TabIndex = 0
        Me.btnConnect.Text = "SQLServerに接続"
        Me.btnConnect.UseVisualStyleBackColor = True
        '
        'txtConString
        '
        Me.txtConString.Location = New System.Drawing.Point(81, 17)
        Me.txtConString.Multiline = True
        Me.txtConString.Name = "txtConString"
        Me.txtConString.Size = New System.Drawing.Size(311, 32)
        Me.txtConString.TabIndex = 1
        Me.txtConString.Text = "Server=localhost,1499;Connect Timeout=6000;Database=sample;user id=sa;password=pa" & _
            "ss"
        '
        'txtList
        '
        Me.txtList.Location = New System.Drawing.Point(12, 286)
        Me.txtList.Multiline = True
        Me.txtList.Name = "txtList"
        Me.txtList.ScrollBars = System.Windows.Forms.ScrollBars.Both
        Me.txtList.Size = New System.Drawing.Size(254, 46)
        Me.txtList.TabIndex = 2
        '
        'btnExec
        '
        Me.btnExec.Enabled = False
        Me.btnExec.Location = New System.Drawing.Point(271, 146)
        Me.btnExec.Name = "btnExec"
        Me.btnExec.Size = New System.Drawing.Size(120, 24)
        Me.btnExec.TabIndex = 3
        Me.btnExec.Text = "SQLを実行"
        Me.btnExec.UseVisualStyleBackColor = True
        '
        'txtSQL
        '
        Me.txtSQL.Location = New System.Drawing.Point(13, 107)
        Me.txtSQL.Multiline = True
        Me.txtSQL.Name = "txtSQL"
        Me.txtSQL.Size = New System.Drawing.Size(378, 33)
        Me.txtSQL.TabIndex = 4
        Me.txtSQL.Text = "SELECT * FROM table1"
        '
        'btnClose
        '
        Me.btnClose.Enabled = False
        Me.btnClose.Location = New System.Drawing.Point(346, 73)
        Me.btnClose.Name = "btnClose"
        Me.btnClose.Size = New System.Drawing.Size(42, 24)
        Me.btnClose.TabIndex = 6
        Me.btnClose.Text = "切断"
        Me.btnClose.UseVisualStyleBackColor = True
        '
        'txtSList
        '
        Me.txtSList.BackColor = System.Drawing.SystemColors.ButtonFace
        Me.txtSList.Location = New System.Drawing.Point(14, 359)
        Me.txtSList.Multiline = True
        Me.txtSList.Name = "txtSList"
        Me.txtSList.ScrollBars = System.Windows.Forms.ScrollBars.Vertical
        Me.txtSList.Size = New System.Drawing.Size(380, 67)
        Me.txtSList.TabIndex = 5
        Me.txtSList.Text = resources.GetString("txtSList.Text")
        '
        'Label1
        '
        Me.Label1.AutoSize = True
        Me.Label1.Location = New System.Drawing.Point(10, 20)
        Me.Label1.Name = "Label1"
        Me.Label1.Size = New System.Drawing.Size(65, 12)
        Me.Label1.TabIndex = 7
        Me.Label1.Text = "接続文字列"
        '
        'Label2
        '
        Me.Label2.AutoSize = True
        Me.Label2.Location = New System.Drawing.Point(11, 92)
        Me.Label2.Name = "Label2"
        Me.Label2.Size = New System.Drawing.Size(69, 12)
        Me.Label2.TabIndex = 8
        Me.Label2.Text = "実行するSQL"
        '
        'Label3
        '
        Me.Label3.AutoSize = True
        Me.Label3.Location = New System.Drawing.Point(13, 190)
        Me.Label3.Name = "Label3"
        Me.Label3.Size = New System.Drawing.Size(53, 12)
        Me.Label3.TabIndex = 9
        Me.Label3.Text = "結果表示"
        '
        'Label4
        '
        Me.Label4.AutoSize = True
        Me.Label4.Location = New System.Drawing.Point(12, 344)
        Me.Label4.Name = "Label4"
        Me.Label4.Size = New System.Drawing.Size(327, 12)
        Me.Label4.TabIndex = 10
        Me.Label4.Text = "参考SQL文(「実行するSQL」にコピー&&ペーストして使用してください)　"
        '
        'Label5
        '
        Me.Label5.AutoSize = True
        Me.Label5.Font = New System.Drawing.Font("MS UI Gothic", 8.25!, System.Drawing.FontStyle.Regular, System.Drawing.GraphicsUnit.Point, CType(128, Byte))
        Me.Label5.Location = New System.Drawing.Point(79, 52)
        Me.Label5.Name = "Label5"
        Me.Label5.Size = New System.Drawing.Size(173, 11)
        Me.Label5.TabIndex = 11
        Me.Label5.Text = "最後にSQL Serverのパスワードを追加"
        '
        'DataGridView1
        '
        Me.DataGridView1.ColumnHeadersHeightSizeMode = System.Windows.Forms.DataGridViewColumnHeadersHeightSizeMode.AutoSize
        Me.DataGridView1.Location = New System.Drawing.Point(12, 206)
        Me.DataGridView1.Name = "DataGridView1"
        Me.DataGridView1.RowTemplate.Height = 21
        Me.DataGridView1.Size = New System.Drawing.Size(379, 74)
        Me.DataGridView1.TabIndex = 12
        '
        'btnUpdate
        '
        Me.btnUpdate.Enabled = False
        Me.btnUpdate.Location = New System.Drawing.Point(273, 286)
        Me.btnUpdate.Name = "btnUpdate"
        Me.btnUpdate.Size = New System.Drawing.Size(119, 22)
        Me.btnUpdate.TabIndex = 13
        Me.btnUpdate.Text = "更新"
        Me.btnUpdate.UseVisualStyleBackColor = True
        '
        'chkKey
        '
        Me.chkKey.AutoSize = True
        Me.chkKey.Checked = True
        Me.chkKey.CheckState = System.Windows.Forms.CheckState.Checked
        Me.chkKey.Location = New System.Drawing.Point(12, 146)
        Me.chkKey.Name = "chkKey"
        Me.chkKey.Size = New System.Drawing.Size(101, 16)
        Me.chkKey.TabIndex = 14
        Me.chkKey.Text = "キー情報を取得"
        Me.chkKey.UseVisualStyleBackColor = True
        '
        'txtKList
        '
        Me.txtKList.BackColor = System.Drawing.SystemColors.ButtonFace
        Me.txtKList.Location = New System.Drawing.Point(119, 146)
        Me.txtKList.Multiline = True
        Me.txtKList.Name = "txtKList"
        Me.txtKList.ScrollBars = System.Windows.Forms.ScrollBars.Vertical
        Me.txtKList.Size = New System.Drawing.Size(137, 47)
        Me.txtKList.TabIndex = 15
        '
        'Form1
        '
        Me.AutoScaleDimensions = New System.Drawing.SizeF(6.0!, 12.0!)
        Me.AutoScaleMode = System.Windows.Forms.AutoScaleMode.Font
        Me.ClientSize = New System.Drawing.Size(400, 429)
        Me.Controls.Add(Me.txtKList)
        Me.Controls.Add(Me.chkKey)
        Me.Controls.Add(Me.btnUpdate)
        Me.Controls.Add(Me.DataGridView1)
        Me.Controls.Add(Me.Label5)
        Me.Controls.Add(Me.Label4)
        Me.Controls.Add(Me.Label3)
        Me.Controls.Add(Me.Label2)
        Me.Controls.Add(Me.Label1)
        Me.Controls.Add(Me.txtSList)
        Me.Controls.Add(Me.btnClose)
        Me.Controls.Add(Me.txtSQL)
        Me.Controls.Add(Me.btnExec)
        Me.Controls.Add(Me.txtList)
        Me.Controls.Add(Me.btnConnect)
        Me.Controls.Add(Me.txtConString)
        Me.Name = "Form1"
        Me.Text = "Client"
        CType(Me.DataGridView1, System.ComponentModel.ISupportInitialize).EndInit()
        CType(Me.BindingSource1, System.ComponentModel.ISupportInitialize).EndInit()
        Me.ResumeLayout(False)
        Me.PerformLayout()

    End Sub
    Friend WithEvents btnConnect As System.Windows.Forms.Button
    Friend WithEvents txtConString As System.Windows.Forms.TextBox
    Friend WithEvents txtList As System.Windows.Forms.TextBox
    Friend WithEvents btnExec As System.Windows.Forms.Button
    Friend WithEvents txtSQL As System.Windows.Forms.TextBox
    Friend WithEvents btnClose As System.Windows.Forms.Button
    Friend WithEvents txtSList As System.Windows.Forms.TextBox
    Friend WithEvents Label1 As System.Windows.Forms.Label
    Friend WithEvents Label2 As System.Windows.Forms.Label
    Friend WithEvents Label3 As System.Windows.Forms.Label
    Friend WithEvents Label4 As System.Windows.Forms.Label
    Friend WithEvents Label5 As System.Windows.Forms.Label
    Friend WithEvents DataGridView1 As System.Windows.Forms.DataGridView
    Friend WithEvents BindingSource1 As System.Windows.Forms.BindingSource
    Friend WithEvents btnUpdate As System.Windows.Forms.Button
    Friend WithEvents chkKey As System.Windows.Forms.CheckBox
    Friend WithEvents txtKList As System.Windows.Forms.TextBox

End Class
