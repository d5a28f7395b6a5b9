<Global.Microsoft.VisualBasic.CompilerServices.DesignerGenerated()> Partial Class frmYesNoPrompt
#Region "Windows Form Designer generated code "
    <System.Diagnostics.DebuggerNonUserCode()> Public Sub New()
        MyBase.New()
        'This call is required by the Windows Form Designer.
        InitializeComponent()
    End Sub
    'Form overrides dispose to clean up the component list.
    <System.Diagnostics.DebuggerNonUserCode()> Protected Overloads Overrides Sub Dispose(ByVal Disposing As Boolean)
        If Disposing Then
            If Not components Is Nothing Then
                components.Dispose()
            End If
        End If
        MyBase.Dispose(Disposing)
    End Sub
    'Required by the Windows Form Designer
    Private components As System.ComponentModel.IContainer
    Public ToolTip1 As System.Windows.Forms.ToolTip
    'NOTE: The following procedure is required by the Windows Form Designer
    'It can be modified using the Windows Form Designer.
    'Do not modify it using the code editor.
    <System.Diagnostics.DebuggerStepThrough()> Private Sub InitializeComponent()
        Me.components = New System.ComponentModel.Container()
        Dim resources As System.ComponentModel.ComponentResourceManager = New System.ComponentModel.ComponentResourceManager(GetType(frmYesNoPrompt))
        Me.ToolTip1 = New System.Windows.Forms.ToolTip(Me.components)
        Me.cmdYes = New C1.Win.C1Input.C1Button()
        Me.cmdNo = New C1.Win.C1Input.C1Button()
        Me.lblWindowMessage = New System.Windows.Forms.Label()
        Me.lblWarningInstructions = New System.Windows.Forms.Label()
        Me.lblWarning = New System.Windows.Forms.Label()
        CType(Me.cmdYes, System.ComponentModel.ISupportInitialize).BeginInit()
        CType(Me.cmdNo, System.ComponentModel.ISupportInitialize).BeginInit()
        Me.SuspendLayout()
        '
        'cmdYes
        '
        Me.cmdYes.DialogResult = System.Windows.Forms.DialogResult.Yes
        Me.cmdYes.Location = New System.Drawing.Point(72, 130)
        Me.cmdYes.Name = "cmdYes"
        Me.cmdYes.Size = New System.Drawing.Size(88, 24)
        Me.cmdYes.TabIndex = 1
        Me.cmdYes.Text = "&Yes"
        Me.cmdYes.UseVisualStyleBackColor = True
        Me.cmdYes.VisualStyleBaseStyle = C1.Win.C1Input.VisualStyle.Office2007Blue
        '
        'cmdNo
        '
        Me.cmdNo.DialogResult = System.Windows.Forms.DialogResult.No
        Me.cmdNo.Location = New System.Drawing.Point(176, 130)
        Me.cmdNo.Name = "cmdNo"
        Me.cmdNo.Size = New System.Drawing.Size(88, 24)
        Me.cmdNo.TabIndex = 0
        Me.cmdNo.Text = "&No"
        Me.cmdNo.UseVisualStyleBackColor = True
        Me.cmdNo.VisualStyleBaseStyle = C1.Win.C1Input.VisualStyle.Office2007Blue
        '
        'lblWindowMessage
        '
        Me.lblWindowMessage.BackColor = System.Drawing.Color.FromArgb(CType(CType(234, Byte), Integer), CType(CType(241, Byte), Integer), CType(CType(250, Byte), Integer))
        Me.lblWindowMessage.Cursor = System.Windows.Forms.Cursors.Default
        Me.lblWindowMessage.Font = New System.Drawing.Font("Arial", 8.0!, System.Drawing.FontStyle.Regular, System.Drawing.GraphicsUnit.Point, CType(0, Byte))
        Me.lblWindowMessage.ForeColor = System.Drawing.SystemColors.ControlText
        Me.lblWindowMessage.Location = New System.Drawing.Point(48, 9)
        Me.lblWindowMessage.Name = "lblWindowMessage"
        Me.lblWindowMessage.RightToLeft = System.Windows.Forms.RightToLeft.No
        Me.lblWindowMessage.Size = New System.Drawing.Size(250, 18)
        Me.lblWindowMessage.TabIndex = 5
        Me.lblWindowMessage.Text = "Are you sure you want to reply to everyone?"
        '
        'lblWarningInstructions
        '
        Me.lblWarningInstructions.BackColor = System.Drawing.Color.FromArgb(CType(CType(234, Byte), Integer), CType(CType(241, Byte), Integer), CType(CType(250, Byte), Integer))
        Me.lblWarningInstructions.Cursor = System.Windows.Forms.Cursors.Default
        Me.lblWarningInstructions.Font = New System.Drawing.Font("Arial", 8.0!, System.Drawing.FontStyle.Regular, System.Drawing.GraphicsUnit.Point, CType(0, Byte))
        Me.lblWarningInstructions.ForeColor = System.Drawing.Color.Black
        Me.lblWarningInstructions.Location = New System.Drawing.Point(12, 40)
        Me.lblWarningInstructions.Name = "lblWarningInstructions"
        Me.lblWarningInstructions.RightToLeft = System.Windows.Forms.RightToLeft.No
        Me.lblWarningInstructions.Size = New System.Drawing.Size(324, 17)
        Me.lblWarningInstructions.TabIndex = 10
        Me.lblWarningInstructions.Text = "WARNING: There are the following external parties in this list:"
        '
        'lblWarning
        '
        Me.lblWarning.BackColor = System.Drawing.Color.FromArgb(CType(CType(234, Byte), Integer), CType(CType(241, Byte), Integer), CType(CType(250, Byte), Integer))
        Me.lblWarning.Cursor = System.Windows.Forms.Cursors.Default
        Me.lblWarning.Font = New System.Drawing.Font("Arial", 8.0!, System.Drawing.FontStyle.Bold, System.Drawing.GraphicsUnit.Point, CType(0, Byte))
        Me.lblWarning.ForeColor = System.Drawing.Color.Black
        Me.lblWarning.Location = New System.Drawing.Point(12, 57)
        Me.lblWarning.Name = "lblWarning"
        Me.lblWarning.RightToLeft = System.Windows.Forms.RightToLeft.No
        Me.lblWarning.Size = New System.Drawing.Size(324, 68)
        Me.lblWarning.TabIndex = 11
        Me.lblWarning.Text = "Alex Example" & Global.Microsoft.VisualBasic.ChrW(13) & Global.Microsoft.VisualBasic.ChrW(10) & "Jordan Sample" & Global.Microsoft.VisualBasic.ChrW(13) & Global.Microsoft.VisualBasic.ChrW(10) & "Taylor Demo " & Global.Microsoft.VisualBasic.ChrW(13) & Global.Microsoft.VisualBasic.ChrW(10) & "and others..."
        Me.lblWarning.Visible = False
        '
        'frmYesNoPrompt
        '
        Me.AcceptButton = Me.cmdNo
        Me.AutoScaleDimensions = New System.Drawing.SizeF(96.0!, 96.0!)
        Me.AutoScaleMode = System.Windows.Forms.AutoScaleMode.Dpi
        Me.AutoSize = True
        Me.BackColor = System.Drawing.Color.FromArgb(CType(CType(234, Byte), Integer), CType(CType(241, Byte), Integer), CType(CType(250, Byte), Integer))
        Me.CancelButton = Me.cmdNo
        Me.ClientSize = New System.Drawing.Size(348, 166)
        Me.Controls.Add(Me.lblWarning)
        Me.Controls.Add(Me.lblWarningInstructions)
        Me.Controls.Add(Me.lblWindowMessage)
        Me.Controls.Add(Me.cmdNo)
        Me.Controls.Add(Me.cmdYes)
        Me.Cursor = System.Windows.Forms.Cursors.Default
        Me.Font = New System.Drawing.Font("Microsoft Sans Serif", 8.25!, System.Drawing.FontStyle.Regular, System.Drawing.GraphicsUnit.Point, CType(0, Byte))
        Me.FormBorderStyle = System.Windows.Forms.FormBorderStyle.FixedSingle
        Me.Icon = CType(resources.GetObject("$this.Icon"), System.Drawing.Icon)
        Me.Location = New System.Drawing.Point(3, 29)
        Me.MaximizeBox = False
        Me.MinimizeBox = False
        Me.Name = "frmYesNoPrompt"
        Me.RightToLeft = System.Windows.Forms.RightToLeft.No
        Me.StartPosition = System.Windows.Forms.FormStartPosition.CenterScreen
        Me.Text = m_friendlyName
        CType(Me.cmdYes, System.ComponentModel.ISupportInitialize).EndInit()
        CType(Me.cmdNo, System.ComponentModel.ISupportInitialize).EndInit()
        Me.ResumeLayout(False)

    End Sub
    Friend WithEvents cmdYes As C1.Win.C1Input.C1Button
    Friend WithEvents cmdNo As C1.Win.C1Input.C1Button
    Public WithEvents lblWindowMessage As System.Windows.Forms.Label
    Public WithEvents lblWarningInstructions As System.Windows.Forms.Label
    Public WithEvents lblWarning As System.Windows.Forms.Label
#End Region
End Class
