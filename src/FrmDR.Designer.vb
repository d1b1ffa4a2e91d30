<Global.Microsoft.VisualBasic.CompilerServices.DesignerGenerated()> _
Partial Class FrmDR
    Inherits System.Windows.Forms.Form

    <System.Diagnostics.DebuggerStepThrough()> _
    Private Sub InitializeComponent()
        Me.lblInfo = New System.Windows.Forms.Label()
        Me.cmdGetReport = New System.Windows.Forms.Button()
        Me.cmdCancel = New System.Windows.Forms.Button()
        Me.SuspendLayout()
        '
        'lblInfo
        '
        Me.lblInfo.Location = New System.Drawing.Point(12, 12)
        Me.lblInfo.Name = "lblInfo"
        Me.lblInfo.Size = New System.Drawing.Size(240, 30)
        Me.lblInfo.Text = "The delivery report is written into a new sheet of the active workbook."
        '
        'cmdGetReport
        '
        Me.cmdGetReport.Location = New System.Drawing.Point(96, 50)
        Me.cmdGetReport.Name = "cmdGetReport"
        Me.cmdGetReport.Size = New System.Drawing.Size(75, 23)
        Me.cmdGetReport.Text = "Get Report"
        '
        'cmdCancel
        '
        Me.cmdCancel.Location = New System.Drawing.Point(177, 50)
        Me.cmdCancel.Name = "cmdCancel"
        Me.cmdCancel.Size = New System.Drawing.Size(75, 23)
        Me.cmdCancel.Text = "Cancel"
        '
        'FrmDR
        '
        Me.ClientSize = New System.Drawing.Size(264, 85)
        Me.Controls.Add(Me.lblInfo)
        Me.Controls.Add(Me.cmdGetReport)
        Me.Controls.Add(Me.cmdCancel)
        Me.MaximizeBox = False
        Me.MinimizeBox = False
        Me.Name = "FrmDR"
        Me.StartPosition = System.Windows.Forms.FormStartPosition.CenterScreen
        Me.Text = "Delivery Report"
        Me.ResumeLayout(False)

    End Sub
    Friend WithEvents lblInfo As System.Windows.Forms.Label
    Friend WithEvents cmdGetReport As System.Windows.Forms.Button
    Friend WithEvents cmdCancel As System.Windows.Forms.Button
End Class
