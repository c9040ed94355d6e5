<Global.Microsoft.VisualBasic.CompilerServices.DesignerGenerated()> _
Partial Class ScriptForm
    Inherits System.Windows.Forms.Form

    'Form overrides dispose to clean up the component list.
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

    'Required by the Windows Form Designer
    Private components As System.ComponentModel.IContainer

    'NOTE: The following procedure is required by the Windows Form Designer
    'It can be modified using the Windows Form Designer.  
    'Do not modify it using the code editor.
    <System.Diagnostics.DebuggerStepThrough()> _
    Private Sub InitializeComponent()
        Dim resources As System.ComponentModel.ComponentResourceManager = New System.ComponentModel.ComponentResourceManager(GetType(ScriptForm))
        Me.Label2 = New System.Windows.Forms.Label()
        Me.numScriptTimeoutPre = New System.Windows.Forms.NumericUpDown()
        Me.Label1 = New System.Windows.Forms.Label()
        Me.txtScriptPre = New System.Windows.Forms.TextBox()
        Me.cmdBrowsePre = New System.Windows.Forms.Button()
        Me.Label3 = New System.Windows.Forms.Label()
        Me.numScriptTimeoutPost = New System.Windows.Forms.NumericUpDown()
        Me.Label4 = New System.Windows.Forms.Label()
        Me.txtScriptPost = New System.Windows.Forms.TextBox()
        Me.cmdBrowsePost = New System.Windows.Forms.Button()
        Me.cmdAddProcessPre = New System.Windows.Forms.Button()
        Me.cmdRemoveProcessPre = New System.Windows.Forms.Button()
        Me.cmdRemoveProcessPost = New System.Windows.Forms.Button()
        Me.cmdAddProcessPost = New System.Windows.Forms.Button()
        Me.lstProcessesPre = New System.Windows.Forms.ListBox()
        Me.lstProcessesPost = New System.Windows.Forms.ListBox()
        Me.Label5 = New System.Windows.Forms.Label()
        Me.Label6 = New System.Windows.Forms.Label()
        Me.GroupBox1 = New System.Windows.Forms.GroupBox()
        Me.GroupBox2 = New System.Windows.Forms.GroupBox()
        CType(Me.numScriptTimeoutPre, System.ComponentModel.ISupportInitialize).BeginInit()
        CType(Me.numScriptTimeoutPost, System.ComponentModel.ISupportInitialize).BeginInit()
        Me.GroupBox1.SuspendLayout()
        Me.GroupBox2.SuspendLayout()
        Me.SuspendLayout()
        '
        'Label2
        '
        Me.Label2.AutoSize = True
        Me.Label2.Location = New System.Drawing.Point(13, 64)
        Me.Label2.Name = "Label2"
        Me.Label2.Size = New System.Drawing.Size(45, 13)
        Me.Label2.TabIndex = 12
        Me.Label2.Text = "Timeout"
        '
        'numScriptTimeoutPre
        '
        Me.numScriptTimeoutPre.Location = New System.Drawing.Point(16, 80)
        Me.numScriptTimeoutPre.Maximum = New Decimal(New Integer() {1000, 0, 0, 0})
        Me.numScriptTimeoutPre.Minimum = New Decimal(New Integer() {10, 0, 0, 0})
        Me.numScriptTimeoutPre.Name = "numScriptTimeoutPre"
        Me.numScriptTimeoutPre.Size = New System.Drawing.Size(79, 20)
        Me.numScriptTimeoutPre.TabIndex = 11
        Me.numScriptTimeoutPre.Value = New Decimal(New Integer() {10, 0, 0, 0})
        '
        'Label1
        '
        Me.Label1.AutoSize = True
        Me.Label1.Location = New System.Drawing.Point(13, 25)
        Me.Label1.Name = "Label1"
        Me.Label1.Size = New System.Drawing.Size(34, 13)
        Me.Label1.TabIndex = 10
        Me.Label1.Text = "Script"
        '
        'txtScriptPre
        '
        Me.txtScriptPre.Location = New System.Drawing.Point(16, 41)
        Me.txtScriptPre.Name = "txtScriptPre"
        Me.txtScriptPre.Size = New System.Drawing.Size(314, 20)
        Me.txtScriptPre.TabIndex = 9
        '
        'cmdBrowsePre
        '
        Me.cmdBrowsePre.Location = New System.Drawing.Point(336, 40)
        Me.cmdBrowsePre.Name = "cmdBrowsePre"
        Me.cmdBrowsePre.Size = New System.Drawing.Size(30, 20)
        Me.cmdBrowsePre.TabIndex = 8
        Me.cmdBrowsePre.Text = "..."
        Me.cmdBrowsePre.UseVisualStyleBackColor = True
        '
        'Label3
        '
        Me.Label3.AutoSize = True
        Me.Label3.Location = New System.Drawing.Point(13, 64)
        Me.Label3.Name = "Label3"
        Me.Label3.Size = New System.Drawing.Size(45, 13)
        Me.Label3.TabIndex = 17
        Me.Label3.Text = "Timeout"
        '
        'numScriptTimeoutPost
        '
        Me.numScriptTimeoutPost.Location = New System.Drawing.Point(16, 80)
        Me.numScriptTimeoutPost.Maximum = New Decimal(New Integer() {1000, 0, 0, 0})
        Me.numScriptTimeoutPost.Minimum = New Decimal(New Integer() {10, 0, 0, 0})
        Me.numScriptTimeoutPost.Name = "numScriptTimeoutPost"
        Me.numScriptTimeoutPost.Size = New System.Drawing.Size(79, 20)
        Me.numScriptTimeoutPost.TabIndex = 16
        Me.numScriptTimeoutPost.Value = New Decimal(New Integer() {10, 0, 0, 0})
        '
        'Label4
        '
        Me.Label4.AutoSize = True
        Me.Label4.Location = New System.Drawing.Point(13, 25)
        Me.Label4.Name = "Label4"
        Me.Label4.Size = New System.Drawing.Size(34, 13)
        Me.Label4.TabIndex = 15
        Me.Label4.Text = "Script"
        '
        'txtScriptPost
        '
        Me.txtScriptPost.Location = New System.Drawing.Point(16, 41)
        Me.txtScriptPost.Name = "txtScriptPost"
        Me.txtScriptPost.Size = New System.Drawing.Size(314, 20)
        Me.txtScriptPost.TabIndex = 14
        '
        'cmdBrowsePost
        '
        Me.cmdBrowsePost.Location = New System.Drawing.Point(336, 40)
        Me.cmdBrowsePost.Name = "cmdBrowsePost"
        Me.cmdBrowsePost.Size = New System.Drawing.Size(30, 20)
        Me.cmdBrowsePost.TabIndex = 13
        Me.cmdBrowsePost.Text = "..."
        Me.cmdBrowsePost.UseVisualStyleBackColor = True
        '
        'cmdAddProcessPre
        '
        Me.cmdAddProcessPre.Location = New System.Drawing.Point(336, 120)
        Me.cmdAddProcessPre.Name = "cmdAddProcessPre"
        Me.cmdAddProcessPre.Size = New System.Drawing.Size(30, 20)
        Me.cmdAddProcessPre.TabIndex = 20
        Me.cmdAddProcessPre.Text = "<<"
        Me.cmdAddProcessPre.UseVisualStyleBackColor = True
        '
        'cmdRemoveProcessPre
        '
        Me.cmdRemoveProcessPre.Location = New System.Drawing.Point(336, 146)
        Me.cmdRemoveProcessPre.Name = "cmdRemoveProcessPre"
        Me.cmdRemoveProcessPre.Size = New System.Drawing.Size(30, 20)
        Me.cmdRemoveProcessPre.TabIndex = 21
        Me.cmdRemoveProcessPre.Text = ">>"
        Me.cmdRemoveProcessPre.UseVisualStyleBackColor = True
        '
        'cmdRemoveProcessPost
        '
        Me.cmdRemoveProcessPost.Location = New System.Drawing.Point(336, 145)
        Me.cmdRemoveProcessPost.Name = "cmdRemoveProcessPost"
        Me.cmdRemoveProcessPost.Size = New System.Drawing.Size(30, 20)
        Me.cmdRemoveProcessPost.TabIndex = 23
        Me.cmdRemoveProcessPost.Text = ">>"
        Me.cmdRemoveProcessPost.UseVisualStyleBackColor = True
        '
        'cmdAddProcessPost
        '
        Me.cmdAddProcessPost.Location = New System.Drawing.Point(336, 119)
        Me.cmdAddProcessPost.Name = "cmdAddProcessPost"
        Me.cmdAddProcessPost.Size = New System.Drawing.Size(30, 20)
        Me.cmdAddProcessPost.TabIndex = 22
        Me.cmdAddProcessPost.Text = "<<"
        Me.cmdAddProcessPost.UseVisualStyleBackColor = True
        '
        'lstProcessesPre
        '
        Me.lstProcessesPre.FormattingEnabled = True
        Me.lstProcessesPre.Location = New System.Drawing.Point(16, 120)
        Me.lstProcessesPre.Name = "lstProcessesPre"
        Me.lstProcessesPre.Size = New System.Drawing.Size(314, 95)
        Me.lstProcessesPre.Sorted = True
        Me.lstProcessesPre.TabIndex = 24
        '
        'lstProcessesPost
        '
        Me.lstProcessesPost.FormattingEnabled = True
        Me.lstProcessesPost.Location = New System.Drawing.Point(16, 119)
        Me.lstProcessesPost.Name = "lstProcessesPost"
        Me.lstProcessesPost.Size = New System.Drawing.Size(314, 95)
        Me.lstProcessesPost.Sorted = True
        Me.lstProcessesPost.TabIndex = 25
        '
        'Label5
        '
        Me.Label5.AutoSize = True
        Me.Label5.Location = New System.Drawing.Point(13, 103)
        Me.Label5.Name = "Label5"
        Me.Label5.Size = New System.Drawing.Size(113, 13)
        Me.Label5.TabIndex = 26
        Me.Label5.Text = "Timeout Kill Processes"
        '
        'Label6
        '
        Me.Label6.AutoSize = True
        Me.Label6.Location = New System.Drawing.Point(13, 104)
        Me.Label6.Name = "Label6"
        Me.Label6.Size = New System.Drawing.Size(113, 13)
        Me.Label6.TabIndex = 27
        Me.Label6.Text = "Timeout Kill Processes"
        '
        'GroupBox1
        '
        Me.GroupBox1.Controls.Add(Me.lstProcessesPre)
        Me.GroupBox1.Controls.Add(Me.Label6)
        Me.GroupBox1.Controls.Add(Me.cmdBrowsePre)
        Me.GroupBox1.Controls.Add(Me.txtScriptPre)
        Me.GroupBox1.Controls.Add(Me.Label1)
        Me.GroupBox1.Controls.Add(Me.numScriptTimeoutPre)
        Me.GroupBox1.Controls.Add(Me.Label2)
        Me.GroupBox1.Controls.Add(Me.cmdAddProcessPre)
        Me.GroupBox1.Controls.Add(Me.cmdRemoveProcessPre)
        Me.GroupBox1.Location = New System.Drawing.Point(12, 12)
        Me.GroupBox1.Name = "GroupBox1"
        Me.GroupBox1.Size = New System.Drawing.Size(376, 240)
        Me.GroupBox1.TabIndex = 28
        Me.GroupBox1.TabStop = False
        Me.GroupBox1.Text = "Script Pre"
        '
        'GroupBox2
        '
        Me.GroupBox2.Controls.Add(Me.txtScriptPost)
        Me.GroupBox2.Controls.Add(Me.cmdBrowsePost)
        Me.GroupBox2.Controls.Add(Me.Label5)
        Me.GroupBox2.Controls.Add(Me.Label4)
        Me.GroupBox2.Controls.Add(Me.lstProcessesPost)
        Me.GroupBox2.Controls.Add(Me.numScriptTimeoutPost)
        Me.GroupBox2.Controls.Add(Me.cmdRemoveProcessPost)
        Me.GroupBox2.Controls.Add(Me.Label3)
        Me.GroupBox2.Controls.Add(Me.cmdAddProcessPost)
        Me.GroupBox2.Location = New System.Drawing.Point(12, 258)
        Me.GroupBox2.Name = "GroupBox2"
        Me.GroupBox2.Size = New System.Drawing.Size(376, 228)
        Me.GroupBox2.TabIndex = 29
        Me.GroupBox2.TabStop = False
        Me.GroupBox2.Text = "Script Post"
        '
        'ScriptForm
        '
        Me.AutoScaleDimensions = New System.Drawing.SizeF(6.0!, 13.0!)
        Me.AutoScaleMode = System.Windows.Forms.AutoScaleMode.Font
        Me.ClientSize = New System.Drawing.Size(402, 498)
        Me.Controls.Add(Me.GroupBox2)
        Me.Controls.Add(Me.GroupBox1)
        Me.Icon = CType(resources.GetObject("$this.Icon"), System.Drawing.Icon)
        Me.MaximizeBox = False
        Me.MinimizeBox = False
        Me.Name = "ScriptForm"
        Me.SizeGripStyle = System.Windows.Forms.SizeGripStyle.Hide
        Me.StartPosition = System.Windows.Forms.FormStartPosition.CenterScreen
        Me.Text = " Script"
        CType(Me.numScriptTimeoutPre, System.ComponentModel.ISupportInitialize).EndInit()
        CType(Me.numScriptTimeoutPost, System.ComponentModel.ISupportInitialize).EndInit()
        Me.GroupBox1.ResumeLayout(False)
        Me.GroupBox1.PerformLayout()
        Me.GroupBox2.ResumeLayout(False)
        Me.GroupBox2.PerformLayout()
        Me.ResumeLayout(False)

    End Sub
    Friend WithEvents Label2 As System.Windows.Forms.Label
    Friend WithEvents numScriptTimeoutPre As System.Windows.Forms.NumericUpDown
    Friend WithEvents Label1 As System.Windows.Forms.Label
    Friend WithEvents txtScriptPre As System.Windows.Forms.TextBox
    Friend WithEvents cmdBrowsePre As System.Windows.Forms.Button
    Friend WithEvents Label3 As System.Windows.Forms.Label
    Friend WithEvents numScriptTimeoutPost As System.Windows.Forms.NumericUpDown
    Friend WithEvents Label4 As System.Windows.Forms.Label
    Friend WithEvents txtScriptPost As System.Windows.Forms.TextBox
    Friend WithEvents cmdBrowsePost As System.Windows.Forms.Button
    Friend WithEvents cmdAddProcessPre As System.Windows.Forms.Button
    Friend WithEvents cmdRemoveProcessPre As System.Windows.Forms.Button
    Friend WithEvents cmdRemoveProcessPost As System.Windows.Forms.Button
    Friend WithEvents cmdAddProcessPost As System.Windows.Forms.Button
    Friend WithEvents lstProcessesPre As System.Windows.Forms.ListBox
    Friend WithEvents lstProcessesPost As System.Windows.Forms.ListBox
    Friend WithEvents Label5 As System.Windows.Forms.Label
    Friend WithEvents Label6 As System.Windows.Forms.Label
    Friend WithEvents GroupBox1 As System.Windows.Forms.GroupBox
    Friend WithEvents GroupBox2 As System.Windows.Forms.GroupBox
End Class
