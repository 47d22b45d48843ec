<Global.Microsoft.VisualBasic.CompilerServices.DesignerGenerated()> _
Partial Class FormRecommend
    Inherits System.Windows.Forms.Form

    'Form 重写 Dispose，以清理组件列表。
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

    'Windows 窗体设计器所必需的
    Private components As System.ComponentModel.IContainer

    '注意: 以下过程是 Windows 窗体设计器所必需的
    '可以使用 Windows 窗体设计器修改它。
    '不要使用代码编辑器修改它。
    <System.Diagnostics.DebuggerStepThrough()> _
    Private Sub InitializeComponent()
        Me.DataGridViewM_History = New System.Windows.Forms.DataGridView
        Me.LinkLabelM_PCount = New System.Windows.Forms.LinkLabel
        Me.LinkLabelM_NPage = New System.Windows.Forms.LinkLabel
        Me.LinkLabelM_FPage = New System.Windows.Forms.LinkLabel
        Me.DateTimePickerEnd = New System.Windows.Forms.DateTimePicker
        Me.DateTimePickerStart = New System.Windows.Forms.DateTimePicker
        Me.Label25 = New System.Windows.Forms.Label
        Me.Label26 = New System.Windows.Forms.Label
        Me.ButtonM_History = New System.Windows.Forms.Button
        Me.Label23 = New System.Windows.Forms.Label
        CType(Me.DataGridViewM_History, System.ComponentModel.ISupportInitialize).BeginInit()
        Me.SuspendLayout()
        '
        'DataGridViewM_History
        '
        Me.DataGridViewM_History.AllowUserToAddRows = False
        Me.DataGridViewM_History.AllowUserToDeleteRows = False
        Me.DataGridViewM_History.BackgroundColor = System.Drawing.SystemColors.Window
        Me.DataGridViewM_History.ColumnHeadersHeightSizeMode = System.Windows.Forms.DataGridViewColumnHeadersHeightSizeMode.AutoSize
        Me.DataGridViewM_History.Location = New System.Drawing.Point(1, 3)
        Me.DataGridViewM_History.Name = "DataGridViewM_History"
        Me.DataGridViewM_History.RowHeadersVisible = False
        Me.DataGridViewM_History.RowTemplate.Height = 23
        Me.DataGridViewM_History.SelectionMode = System.Windows.Forms.DataGridViewSelectionMode.FullRowSelect
        Me.DataGridViewM_History.Size = New System.Drawing.Size(733, 395)
        Me.DataGridViewM_History.TabIndex = 2
        '
        'LinkLabelM_PCount
        '
        Me.LinkLabelM_PCount.AutoSize = True
        Me.LinkLabelM_PCount.Location = New System.Drawing.Point(693, 408)
        Me.LinkLabelM_PCount.Name = "LinkLabelM_PCount"
        Me.LinkLabelM_PCount.Size = New System.Drawing.Size(23, 12)
        Me.LinkLabelM_PCount.TabIndex = 98
        Me.LinkLabelM_PCount.TabStop = True
        Me.LinkLabelM_PCount.Text = "0/0"
        '
        'LinkLabelM_NPage
        '
        Me.LinkLabelM_NPage.AutoSize = True
        Me.LinkLabelM_NPage.Location = New System.Drawing.Point(646, 408)
        Me.LinkLabelM_NPage.Name = "LinkLabelM_NPage"
        Me.LinkLabelM_NPage.Size = New System.Drawing.Size(41, 12)
        Me.LinkLabelM_NPage.TabIndex = 97
        Me.LinkLabelM_NPage.TabStop = True
        Me.LinkLabelM_NPage.Text = "下一页"
        '
        'LinkLabelM_FPage
        '
        Me.LinkLabelM_FPage.AutoSize = True
        Me.LinkLabelM_FPage.Location = New System.Drawing.Point(599, 408)
        Me.LinkLabelM_FPage.Name = "LinkLabelM_FPage"
        Me.LinkLabelM_FPage.Size = New System.Drawing.Size(41, 12)
        Me.LinkLabelM_FPage.TabIndex = 96
        Me.LinkLabelM_FPage.TabStop = True
        Me.LinkLabelM_FPage.Text = "上一页"
        '
        'DateTimePickerEnd
        '
        Me.DateTimePickerEnd.Location = New System.Drawing.Point(407, 404)
        Me.DateTimePickerEnd.Name = "DateTimePickerEnd"
        Me.DateTimePickerEnd.Size = New System.Drawing.Size(110, 21)
        Me.DateTimePickerEnd.TabIndex = 95
        '
        'DateTimePickerStart
        '
        Me.DateTimePickerStart.Location = New System.Drawing.Point(270, 403)
        Me.DateTimePickerStart.Name = "DateTimePickerStart"
        Me.DateTimePickerStart.Size = New System.Drawing.Size(110, 21)
        Me.DateTimePickerStart.TabIndex = 94
        '
        'Label25
        '
        Me.Label25.AutoSize = True
        Me.Label25.Location = New System.Drawing.Point(385, 408)
        Me.Label25.Name = "Label25"
        Me.Label25.Size = New System.Drawing.Size(17, 12)
        Me.Label25.TabIndex = 93
        Me.Label25.Text = "到"
        '
        'Label26
        '
        Me.Label26.AutoSize = True
        Me.Label26.Location = New System.Drawing.Point(247, 408)
        Me.Label26.Name = "Label26"
        Me.Label26.Size = New System.Drawing.Size(17, 12)
        Me.Label26.TabIndex = 92
        Me.Label26.Text = "从"
        '
        'ButtonM_History
        '
        Me.ButtonM_History.Location = New System.Drawing.Point(523, 402)
        Me.ButtonM_History.Name = "ButtonM_History"
        Me.ButtonM_History.Size = New System.Drawing.Size(66, 23)
        Me.ButtonM_History.TabIndex = 91
        Me.ButtonM_History.Text = "搜索(&G)"
        Me.ButtonM_History.UseVisualStyleBackColor = True
        '
        'Label23
        '
        Me.Label23.AutoSize = True
        Me.Label23.ForeColor = System.Drawing.Color.Red
        Me.Label23.Location = New System.Drawing.Point(23, 408)
        Me.Label23.Name = "Label23"
        Me.Label23.Size = New System.Drawing.Size(209, 12)
        Me.Label23.TabIndex = 99
        Me.Label23.Text = "注意:终身版的用户的到期时间为永远!"
        '
        'FormRecommend
        '
        Me.AutoScaleDimensions = New System.Drawing.SizeF(6.0!, 12.0!)
        Me.AutoScaleMode = System.Windows.Forms.AutoScaleMode.Font
        Me.ClientSize = New System.Drawing.Size(737, 434)
        Me.Controls.Add(Me.Label23)
        Me.Controls.Add(Me.LinkLabelM_PCount)
        Me.Controls.Add(Me.LinkLabelM_NPage)
        Me.Controls.Add(Me.LinkLabelM_FPage)
        Me.Controls.Add(Me.DateTimePickerEnd)
        Me.Controls.Add(Me.DateTimePickerStart)
        Me.Controls.Add(Me.Label25)
        Me.Controls.Add(Me.Label26)
        Me.Controls.Add(Me.ButtonM_History)
        Me.Controls.Add(Me.DataGridViewM_History)
        Me.MaximizeBox = False
        Me.MinimizeBox = False
        Me.Name = "FormRecommend"
        Me.ShowIcon = False
        Me.StartPosition = System.Windows.Forms.FormStartPosition.CenterParent
        Me.Text = "推荐查看"
        CType(Me.DataGridViewM_History, System.ComponentModel.ISupportInitialize).EndInit()
        Me.ResumeLayout(False)
        Me.PerformLayout()

    End Sub
    Friend WithEvents DataGridViewM_History As System.Windows.Forms.DataGridView
    Friend WithEvents LinkLabelM_PCount As System.Windows.Forms.LinkLabel
    Friend WithEvents LinkLabelM_NPage As System.Windows.Forms.LinkLabel
    Friend WithEvents LinkLabelM_FPage As System.Windows.Forms.LinkLabel
    Friend WithEvents DateTimePickerEnd As System.Windows.Forms.DateTimePicker
    Friend WithEvents DateTimePickerStart As System.Windows.Forms.DateTimePicker
    Friend WithEvents Label25 As System.Windows.Forms.Label
    Friend WithEvents Label26 As System.Windows.Forms.Label
    Friend WithEvents ButtonM_History As System.Windows.Forms.Button
    Friend WithEvents Label23 As System.Windows.Forms.Label
    End Class
