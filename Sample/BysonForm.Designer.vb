<Global.Microsoft.VisualBasic.CompilerServices.DesignerGenerated()> _
Partial Class BysonForm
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

    'Windows フォーム デザイナで必要です。
    Private components As System.ComponentModel.IContainer

    'メモ: 以下のプロシージャは Windows フォーム デザイナで必要です。
    'Windows フォーム デザイナを使用して変更できます。  
    'コード エディタを使って変更しないでください。
    <System.Diagnostics.DebuggerStepThrough()> _
    Private Sub InitializeComponent()
        Me.SplitContainerFrame = New System.Windows.Forms.SplitContainer()
        Me.ButtonExit = New System.Windows.Forms.Button()
        Me.ComboBoxColor = New System.Windows.Forms.ComboBox()
        Me.ComboBoxFont = New System.Windows.Forms.ComboBox()
        Me.PictureBoxCanvas = New System.Windows.Forms.PictureBox()
        Me.ButtonSave = New System.Windows.Forms.Button()
        Me.ButtonOpen = New System.Windows.Forms.Button()
        CType(Me.SplitContainerFrame, System.ComponentModel.ISupportInitialize).BeginInit()
        Me.SplitContainerFrame.Panel1.SuspendLayout()
        Me.SplitContainerFrame.Panel2.SuspendLayout()
        Me.SplitContainerFrame.SuspendLayout()
        CType(Me.PictureBoxCanvas, System.ComponentModel.ISupportInitialize).BeginInit()
        Me.SuspendLayout()
        '
        'SplitContainerFrame
        '
        Me.SplitContainerFrame.Dock = System.Windows.Forms.DockStyle.Fill
        Me.SplitContainerFrame.FixedPanel = System.Windows.Forms.FixedPanel.Panel1
        Me.SplitContainerFrame.Location = New System.Drawing.Point(0, 0)
        Me.SplitContainerFrame.Name = "SplitContainerFrame"
        '
        'SplitContainerFrame.Panel1
        '
        Me.SplitContainerFrame.Panel1.Controls.Add(Me.ButtonOpen)
        Me.SplitContainerFrame.Panel1.Controls.Add(Me.ButtonSave)
        Me.SplitContainerFrame.Panel1.Controls.Add(Me.ButtonExit)
        Me.SplitContainerFrame.Panel1.Controls.Add(Me.ComboBoxColor)
        Me.SplitContainerFrame.Panel1.Controls.Add(Me.ComboBoxFont)
        '
        'SplitContainerFrame.Panel2
        '
        Me.SplitContainerFrame.Panel2.Controls.Add(Me.PictureBoxCanvas)
        Me.SplitContainerFrame.Size = New System.Drawing.Size(461, 283)
        Me.SplitContainerFrame.SplitterDistance = 153
        Me.SplitContainerFrame.TabIndex = 0
        '
        'ButtonExit
        '
        Me.ButtonExit.Anchor = CType(((System.Windows.Forms.AnchorStyles.Bottom Or System.Windows.Forms.AnchorStyles.Left) _
            Or System.Windows.Forms.AnchorStyles.Right), System.Windows.Forms.AnchorStyles)
        Me.ButtonExit.Location = New System.Drawing.Point(13, 248)
        Me.ButtonExit.Name = "ButtonExit"
        Me.ButtonExit.Size = New System.Drawing.Size(126, 23)
        Me.ButtonExit.TabIndex = 3
        Me.ButtonExit.Text = "exit"
        Me.ButtonExit.UseVisualStyleBackColor = True
        '
        'ComboBoxColor
        '
        Me.ComboBoxColor.Anchor = CType(((System.Windows.Forms.AnchorStyles.Top Or System.Windows.Forms.AnchorStyles.Left) _
            Or System.Windows.Forms.AnchorStyles.Right), System.Windows.Forms.AnchorStyles)
        Me.ComboBoxColor.DropDownStyle = System.Windows.Forms.ComboBoxStyle.DropDownList
        Me.ComboBoxColor.FormattingEnabled = True
        Me.ComboBoxColor.Location = New System.Drawing.Point(13, 36)
        Me.ComboBoxColor.Name = "ComboBoxColor"
        Me.ComboBoxColor.Size = New System.Drawing.Size(126, 20)
        Me.ComboBoxColor.TabIndex = 2
        '
        'ComboBoxFont
        '
        Me.ComboBoxFont.Anchor = CType(((System.Windows.Forms.AnchorStyles.Top Or System.Windows.Forms.AnchorStyles.Left) _
            Or System.Windows.Forms.AnchorStyles.Right), System.Windows.Forms.AnchorStyles)
        Me.ComboBoxFont.DropDownStyle = System.Windows.Forms.ComboBoxStyle.DropDownList
        Me.ComboBoxFont.FormattingEnabled = True
        Me.ComboBoxFont.Location = New System.Drawing.Point(13, 9)
        Me.ComboBoxFont.Name = "ComboBoxFont"
        Me.ComboBoxFont.Size = New System.Drawing.Size(127, 20)
        Me.ComboBoxFont.TabIndex = 1
        '
        'PictureBoxCanvas
        '
        Me.PictureBoxCanvas.BackColor = System.Drawing.SystemColors.ControlLightLight
        Me.PictureBoxCanvas.BorderStyle = System.Windows.Forms.BorderStyle.FixedSingle
        Me.PictureBoxCanvas.Dock = System.Windows.Forms.DockStyle.Fill
        Me.PictureBoxCanvas.Location = New System.Drawing.Point(0, 0)
        Me.PictureBoxCanvas.Name = "PictureBoxCanvas"
        Me.PictureBoxCanvas.Size = New System.Drawing.Size(304, 283)
        Me.PictureBoxCanvas.TabIndex = 0
        Me.PictureBoxCanvas.TabStop = False
        '
        'ButtonSave
        '
        Me.ButtonSave.Anchor = CType(((System.Windows.Forms.AnchorStyles.Bottom Or System.Windows.Forms.AnchorStyles.Left) _
            Or System.Windows.Forms.AnchorStyles.Right), System.Windows.Forms.AnchorStyles)
        Me.ButtonSave.Location = New System.Drawing.Point(13, 222)
        Me.ButtonSave.Name = "ButtonSave"
        Me.ButtonSave.Size = New System.Drawing.Size(126, 23)
        Me.ButtonSave.TabIndex = 4
        Me.ButtonSave.Text = "save"
        Me.ButtonSave.UseVisualStyleBackColor = True
        '
        'ButtonOpen
        '
        Me.ButtonOpen.Anchor = CType(((System.Windows.Forms.AnchorStyles.Bottom Or System.Windows.Forms.AnchorStyles.Left) _
            Or System.Windows.Forms.AnchorStyles.Right), System.Windows.Forms.AnchorStyles)
        Me.ButtonOpen.Location = New System.Drawing.Point(13, 196)
        Me.ButtonOpen.Name = "ButtonOpen"
        Me.ButtonOpen.Size = New System.Drawing.Size(126, 23)
        Me.ButtonOpen.TabIndex = 5
        Me.ButtonOpen.Text = "open"
        Me.ButtonOpen.UseVisualStyleBackColor = True
        '
        'BysonForm
        '
        Me.AutoScaleDimensions = New System.Drawing.SizeF(6.0!, 12.0!)
        Me.AutoScaleMode = System.Windows.Forms.AutoScaleMode.Font
        Me.ClientSize = New System.Drawing.Size(461, 283)
        Me.Controls.Add(Me.SplitContainerFrame)
        Me.Name = "BysonForm"
        Me.ShowIcon = False
        Me.Text = "Byson test"
        Me.SplitContainerFrame.Panel1.ResumeLayout(False)
        Me.SplitContainerFrame.Panel2.ResumeLayout(False)
        CType(Me.SplitContainerFrame, System.ComponentModel.ISupportInitialize).EndInit()
        Me.SplitContainerFrame.ResumeLayout(False)
        CType(Me.PictureBoxCanvas, System.ComponentModel.ISupportInitialize).EndInit()
        Me.ResumeLayout(False)

    End Sub
    Friend WithEvents SplitContainerFrame As System.Windows.Forms.SplitContainer
    Friend WithEvents ButtonExit As System.Windows.Forms.Button
    Friend WithEvents ComboBoxColor As System.Windows.Forms.ComboBox
    Friend WithEvents ComboBoxFont As System.Windows.Forms.ComboBox
    Friend WithEvents PictureBoxCanvas As System.Windows.Forms.PictureBox
    Friend WithEvents ButtonOpen As System.Windows.Forms.Button
    Friend WithEvents ButtonSave As System.Windows.Forms.Button

End Class
