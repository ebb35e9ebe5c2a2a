<Global.Microsoft.VisualBasic.CompilerServices.DesignerGenerated()> _
Partial Class frmKariPass7
    Inherits System.Windows.Forms.Form

    'フォームがコンポーネントの一覧をクリーンアップするために dispose をオーバーライドします。
    <System.Diagnostics.DebuggerNonUserCode()> _
    Protected Overrides Sub Dispose(ByVal disposing As Boolean)
        Try
            If disposing AndAlso components IsNot Nothing Then
                components.Dispose()
            End If
        Finally
            MyBase.Dispose(disposing)
        End Try
    End Sub

    'Windows フォーム デザイナーで必要です。
    Private components As System.ComponentModel.IContainer

    'メモ: 以下のプロシージャは Windows フォーム デザイナーで必要です。
    'Windows フォーム デザイナーを使用して変更できます。  
    'コード エディターを使って変更しないでください。
    <System.Diagnostics.DebuggerStepThrough()> _
    Private Sub InitializeComponent()
        Me.components = New System.ComponentModel.Container()
        Me.lbComment = New System.Windows.Forms.Label()
        Me.lbMSG = New System.Windows.Forms.Label()
        Me.lbZan = New System.Windows.Forms.Label()
        Me.lbUserInfo = New System.Windows.Forms.Label()
        Me.Label2 = New System.Windows.Forms.Label()
        Me.Label3 = New System.Windows.Forms.Label()
        Me.Label4 = New System.Windows.Forms.Label()
        Me.Label5 = New System.Windows.Forms.Label()
        Me.Label6 = New System.Windows.Forms.Label()
        Me.GroupBox1 = New System.Windows.Forms.GroupBox()
        Me.cmdTouroku = New System.Windows.Forms.Button()
        Me.txtUser = New WakoTextBox7.WakoTextBox7()
        Me.cmdClose = New System.Windows.Forms.Button()
        Me.cmdOnline = New System.Windows.Forms.Button()
        Me.cmdEnd = New System.Windows.Forms.Button()
        Me.Timer1 = New System.Windows.Forms.Timer(Me.components)
        Me.GroupBox1.SuspendLayout()
        Me.SuspendLayout()
        '
        'lbComment
        '
        Me.lbComment.AutoSize = True
        Me.lbComment.Font = New System.Drawing.Font("MS UI Gothic", 14.25!, System.Drawing.FontStyle.Bold, System.Drawing.GraphicsUnit.Point, CType(128, Byte))
        Me.lbComment.ForeColor = System.Drawing.Color.Red
        Me.lbComment.Location = New System.Drawing.Point(12, 9)
        Me.lbComment.Name = "lbComment"
        Me.lbComment.Size = New System.Drawing.Size(376, 19)
        Me.lbComment.TabIndex = 0
        Me.lbComment.Text = "注意!!  本製品は、フリーウェアではありません。"
        '
        'lbMSG
        '
        Me.lbMSG.Location = New System.Drawing.Point(13, 44)
        Me.lbMSG.Name = "lbMSG"
        Me.lbMSG.Size = New System.Drawing.Size(423, 65)
        Me.lbMSG.TabIndex = 1
        Me.lbMSG.Text = "*"
        '
        'lbZan
        '
        Me.lbZan.Font = New System.Drawing.Font("MS UI Gothic", 14.25!, System.Drawing.FontStyle.Bold, System.Drawing.GraphicsUnit.Point, CType(128, Byte))
        Me.lbZan.ForeColor = System.Drawing.Color.Red
        Me.lbZan.Location = New System.Drawing.Point(12, 120)
        Me.lbZan.Name = "lbZan"
        Me.lbZan.Size = New System.Drawing.Size(376, 26)
        Me.lbZan.TabIndex = 2
        Me.lbZan.Text = "*"
        Me.lbZan.TextAlign = System.Drawing.ContentAlignment.MiddleCenter
        '
        'lbUserInfo
        '
        Me.lbUserInfo.Font = New System.Drawing.Font("MS UI Gothic", 12.0!, System.Drawing.FontStyle.Regular, System.Drawing.GraphicsUnit.Point, CType(128, Byte))
        Me.lbUserInfo.ForeColor = System.Drawing.SystemColors.ControlText
        Me.lbUserInfo.Location = New System.Drawing.Point(351, 163)
        Me.lbUserInfo.Name = "lbUserInfo"
        Me.lbUserInfo.Size = New System.Drawing.Size(272, 26)
        Me.lbUserInfo.TabIndex = 3
        Me.lbUserInfo.Text = "*"
        Me.lbUserInfo.TextAlign = System.Drawing.ContentAlignment.MiddleCenter
        '
        'Label2
        '
        Me.Label2.AutoSize = True
        Me.Label2.Location = New System.Drawing.Point(13, 169)
        Me.Label2.Name = "Label2"
        Me.Label2.Size = New System.Drawing.Size(130, 15)
        Me.Label2.TabIndex = 4
        Me.Label2.Text = "製品登録までの流れ"
        '
        'Label3
        '
        Me.Label3.AutoSize = True
        Me.Label3.Location = New System.Drawing.Point(24, 195)
        Me.Label3.Name = "Label3"
        Me.Label3.Size = New System.Drawing.Size(311, 15)
        Me.Label3.TabIndex = 5
        Me.Label3.Text = "①オンライン申請からお客様情報を送信して下さい。"
        '
        'Label4
        '
        Me.Label4.AutoSize = True
        Me.Label4.Location = New System.Drawing.Point(24, 221)
        Me.Label4.Name = "Label4"
        Me.Label4.Size = New System.Drawing.Size(290, 15)
        Me.Label4.TabIndex = 6
        Me.Label4.Text = "②登録のご確認のメールを弊社から返信します。"
        '
        'Label5
        '
        Me.Label5.Location = New System.Drawing.Point(24, 245)
        Me.Label5.Name = "Label5"
        Me.Label5.Size = New System.Drawing.Size(296, 35)
        Me.Label5.TabIndex = 7
        Me.Label5.Text = "③メールに記載されている振込先に送金下さい。入金確認後、ライセンス番号をメール致しま" &
    "す。"
        '
        'Label6
        '
        Me.Label6.Location = New System.Drawing.Point(24, 289)
        Me.Label6.Name = "Label6"
        Me.Label6.Size = New System.Drawing.Size(296, 35)
        Me.Label6.TabIndex = 8
        Me.Label6.Text = "③’　販売店経由の場合、ライセンス番号を　　　メールします。"
        '
        'GroupBox1
        '
        Me.GroupBox1.Controls.Add(Me.cmdTouroku)
        Me.GroupBox1.Controls.Add(Me.txtUser)
        Me.GroupBox1.Location = New System.Drawing.Point(351, 221)
        Me.GroupBox1.Name = "GroupBox1"
        Me.GroupBox1.Size = New System.Drawing.Size(277, 96)
        Me.GroupBox1.TabIndex = 9
        Me.GroupBox1.TabStop = False
        Me.GroupBox1.Text = "ライセンス登録"
        '
        'cmdTouroku
        '
        Me.cmdTouroku.Location = New System.Drawing.Point(144, 53)
        Me.cmdTouroku.Name = "cmdTouroku"
        Me.cmdTouroku.Size = New System.Drawing.Size(122, 36)
        Me.cmdTouroku.TabIndex = 2
        Me.cmdTouroku.Text = "ライセンス登録"
        Me.cmdTouroku.UseVisualStyleBackColor = True
        '
        'txtUser
        '
        Me.txtUser.BackColor = System.Drawing.Color.White
        Me.txtUser.Font = New System.Drawing.Font("MS UI Gothic", 12.0!, System.Drawing.FontStyle.Regular, System.Drawing.GraphicsUnit.Point, CType(128, Byte))
        Me.txtUser.ImeMode = System.Windows.Forms.ImeMode.Off
        Me.txtUser.Location = New System.Drawing.Point(6, 24)
        Me.txtUser.Name = "txtUser"
        Me.txtUser.OnBackColor = System.Drawing.Color.LemonChiffon
        Me.txtUser.OutBackColor = System.Drawing.Color.White
        Me.txtUser.Size = New System.Drawing.Size(260, 23)
        Me.txtUser.TabIndex = 1
        '
        'cmdClose
        '
        Me.cmdClose.Location = New System.Drawing.Point(501, 21)
        Me.cmdClose.Name = "cmdClose"
        Me.cmdClose.Size = New System.Drawing.Size(127, 34)
        Me.cmdClose.TabIndex = 10
        Me.cmdClose.Text = "あとで登録(&C)"
        Me.cmdClose.UseVisualStyleBackColor = True
        '
        'cmdOnline
        '
        Me.cmdOnline.Location = New System.Drawing.Point(501, 61)
        Me.cmdOnline.Name = "cmdOnline"
        Me.cmdOnline.Size = New System.Drawing.Size(127, 34)
        Me.cmdOnline.TabIndex = 11
        Me.cmdOnline.Text = "オンライン申請(&O)"
        Me.cmdOnline.UseVisualStyleBackColor = True
        '
        'cmdEnd
        '
        Me.cmdEnd.Location = New System.Drawing.Point(501, 101)
        Me.cmdEnd.Name = "cmdEnd"
        Me.cmdEnd.Size = New System.Drawing.Size(127, 34)
        Me.cmdEnd.TabIndex = 12
        Me.cmdEnd.Text = "終了(&X)"
        Me.cmdEnd.UseVisualStyleBackColor = True
        '
        'Timer1
        '
        Me.Timer1.Interval = 1
        '
        'frmKariPass7
        '
        Me.AutoScaleDimensions = New System.Drawing.SizeF(8.0!, 15.0!)
        Me.AutoScaleMode = System.Windows.Forms.AutoScaleMode.Font
        Me.ClientSize = New System.Drawing.Size(635, 330)
        Me.Controls.Add(Me.cmdEnd)
        Me.Controls.Add(Me.cmdOnline)
        Me.Controls.Add(Me.cmdClose)
        Me.Controls.Add(Me.GroupBox1)
        Me.Controls.Add(Me.Label6)
        Me.Controls.Add(Me.Label5)
        Me.Controls.Add(Me.Label4)
        Me.Controls.Add(Me.Label3)
        Me.Controls.Add(Me.Label2)
        Me.Controls.Add(Me.lbUserInfo)
        Me.Controls.Add(Me.lbZan)
        Me.Controls.Add(Me.lbMSG)
        Me.Controls.Add(Me.lbComment)
        Me.Font = New System.Drawing.Font("MS UI Gothic", 11.25!, System.Drawing.FontStyle.Regular, System.Drawing.GraphicsUnit.Point, CType(128, Byte))
        Me.Margin = New System.Windows.Forms.Padding(4)
        Me.MaximizeBox = False
        Me.MinimizeBox = False
        Me.Name = "frmKariPass7"
        Me.Text = "ユーザー登録"
        Me.GroupBox1.ResumeLayout(False)
        Me.GroupBox1.PerformLayout()
        Me.ResumeLayout(False)
        Me.PerformLayout()

    End Sub

    Friend WithEvents lbComment As Label
    Friend WithEvents lbMSG As Label
    Friend WithEvents lbZan As Label
    Friend WithEvents lbUserInfo As Label
    Friend WithEvents Label2 As Label
    Friend WithEvents Label3 As Label
    Friend WithEvents Label4 As Label
    Friend WithEvents Label5 As Label
    Friend WithEvents Label6 As Label
    Friend WithEvents GroupBox1 As GroupBox
    Friend WithEvents cmdTouroku As Button
    Friend WithEvents txtUser As WakoTextBox7.WakoTextBox7
    Friend WithEvents cmdClose As Button
    Friend WithEvents cmdOnline As Button
    Friend WithEvents cmdEnd As Button
    Friend WithEvents Timer1 As Timer
End Class
