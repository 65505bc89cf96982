<Global.Microsoft.VisualBasic.CompilerServices.DesignerGenerated()> _
Partial Class Form2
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
        Dim resources As System.ComponentModel.ComponentResourceManager = New System.ComponentModel.ComponentResourceManager(GetType(Form2))
        Me.txtLog = New System.Windows.Forms.RichTextBox()
        Me.btnButton = New System.Windows.Forms.Button()
        Me.ProgressBarUnit = New System.Windows.Forms.ProgressBar()
        Me.ProgressBarTotal = New System.Windows.Forms.ProgressBar()
        Me.cbAutoClose = New System.Windows.Forms.CheckBox()
        Me.SuspendLayout()
        '
        'txtLog
        '
        Me.txtLog.BackColor = System.Drawing.SystemColors.Window
        Me.txtLog.BorderStyle = System.Windows.Forms.BorderStyle.FixedSingle
        Me.txtLog.Location = New System.Drawing.Point(12, 70)
        Me.txtLog.Name = "txtLog"
        Me.txtLog.ReadOnly = True
        Me.txtLog.Size = New System.Drawing.Size(493, 204)
        Me.txtLog.TabIndex = 0
        Me.txtLog.Text = ""
        Me.txtLog.WordWrap = False
        '
        'btnButton
        '
        Me.btnButton.Location = New System.Drawing.Point(409, 280)
        Me.btnButton.Name = "btnButton"
        Me.btnButton.Size = New System.Drawing.Size(96, 23)
        Me.btnButton.TabIndex = 1
        Me.btnButton.Text = "キャンセル"
        Me.btnButton.UseVisualStyleBackColor = True
        '
        'ProgressBarUnit
        '
        Me.ProgressBarUnit.Location = New System.Drawing.Point(13, 41)
        Me.ProgressBarUnit.Name = "ProgressBarUnit"
        Me.ProgressBarUnit.Size = New System.Drawing.Size(492, 23)
        Me.ProgressBarUnit.Style = System.Windows.Forms.ProgressBarStyle.Continuous
        Me.ProgressBarUnit.TabIndex = 2
        '
        'ProgressBarTotal
        '
        Me.ProgressBarTotal.Location = New System.Drawing.Point(13, 12)
        Me.ProgressBarTotal.Name = "ProgressBarTotal"
        Me.ProgressBarTotal.Size = New System.Drawing.Size(492, 23)
        Me.ProgressBarTotal.Style = System.Windows.Forms.ProgressBarStyle.Continuous
        Me.ProgressBarTotal.TabIndex = 2
        '
        'cbAutoClose
        '
        Me.cbAutoClose.AutoSize = True
        Me.cbAutoClose.Location = New System.Drawing.Point(13, 286)
        Me.cbAutoClose.Name = "cbAutoClose"
        Me.cbAutoClose.Size = New System.Drawing.Size(158, 16)
        Me.cbAutoClose.TabIndex = 3
        Me.cbAutoClose.Text = "DL終了時に自動的に閉じる"
        Me.cbAutoClose.UseVisualStyleBackColor = True
        '
        'Form2
        '
        Me.AutoScaleDimensions = New System.Drawing.SizeF(6.0!, 12.0!)
        Me.AutoScaleMode = System.Windows.Forms.AutoScaleMode.Font
        Me.ClientSize = New System.Drawing.Size(517, 312)
        Me.Controls.Add(Me.cbAutoClose)
        Me.Controls.Add(Me.ProgressBarTotal)
        Me.Controls.Add(Me.ProgressBarUnit)
        Me.Controls.Add(Me.btnButton)
        Me.Controls.Add(Me.txtLog)
        Me.FormBorderStyle = System.Windows.Forms.FormBorderStyle.FixedSingle
        Me.Icon = CType(resources.GetObject("$this.Icon"), System.Drawing.Icon)
        Me.MaximizeBox = False
        Me.Name = "Form2"
        Me.ShowInTaskbar = False
        Me.SizeGripStyle = System.Windows.Forms.SizeGripStyle.Hide
        Me.Text = "BuriBuriDownLoader"
        Me.ResumeLayout(False)
        Me.PerformLayout()

    End Sub
    Friend WithEvents txtLog As System.Windows.Forms.RichTextBox
    Friend WithEvents btnButton As System.Windows.Forms.Button
    Friend WithEvents ProgressBarUnit As System.Windows.Forms.ProgressBar
    Friend WithEvents ProgressBarTotal As System.Windows.Forms.ProgressBar
    Friend WithEvents cbAutoClose As System.Windows.Forms.CheckBox
End Class
