<Global.Microsoft.VisualBasic.CompilerServices.DesignerGenerated()> _
Partial Class frmMain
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

    <System.Diagnostics.DebuggerStepThrough()> _
    Private Sub InitializeComponent()
        Me.lblDocNumber = New System.Windows.Forms.Label
        Me.txtDocNumber = New System.Windows.Forms.TextBox
        Me.lblDestination = New System.Windows.Forms.Label
        Me.txtDestination = New System.Windows.Forms.TextBox
        Me.btnConvert = New System.Windows.Forms.Button
        Me.txtLog = New System.Windows.Forms.TextBox
        Me.pgSettings = New System.Windows.Forms.PropertyGrid
        Me.SuspendLayout()
        Me.lblDocNumber.AutoSize = True
        Me.lblDocNumber.Location = New System.Drawing.Point(12, 15)
        Me.lblDocNumber.Text = "Document number:"
        Me.txtDocNumber.Location = New System.Drawing.Point(130, 12)
        Me.txtDocNumber.Size = New System.Drawing.Size(200, 20)
        Me.lblDestination.AutoSize = True
        Me.lblDestination.Location = New System.Drawing.Point(12, 41)
        Me.lblDestination.Text = "Destination folder:"
        Me.txtDestination.Location = New System.Drawing.Point(130, 38)
        Me.txtDestination.Size = New System.Drawing.Size(300, 20)
        Me.btnConvert.Location = New System.Drawing.Point(130, 64)
        Me.btnConvert.Size = New System.Drawing.Size(150, 23)
        Me.btnConvert.Text = "Convert files..."
        Me.txtLog.Location = New System.Drawing.Point(12, 96)
        Me.txtLog.Multiline = True
        Me.txtLog.ReadOnly = True
        Me.txtLog.ScrollBars = System.Windows.Forms.ScrollBars.Vertical
        Me.txtLog.Size = New System.Drawing.Size(418, 250)
        Me.pgSettings.Location = New System.Drawing.Point(440, 12)
        Me.pgSettings.Size = New System.Drawing.Size(300, 334)
        Me.ClientSize = New System.Drawing.Size(752, 358)
        Me.Controls.Add(Me.lblDocNumber)
        Me.Controls.Add(Me.txtDocNumber)
        Me.Controls.Add(Me.lblDestination)
        Me.Controls.Add(Me.txtDestination)
        Me.Controls.Add(Me.btnConvert)
        Me.Controls.Add(Me.txtLog)
        Me.Controls.Add(Me.pgSettings)
        Me.Name = "frmMain"
        Me.Text = "ZENRATOR"
        Me.ResumeLayout(False)
        Me.PerformLayout()

    End Sub
    Friend WithEvents lblDocNumber As System.Windows.Forms.Label
    Friend WithEvents txtDocNumber As System.Windows.Forms.TextBox
    Friend WithEvents lblDestination As System.Windows.Forms.Label
    Friend WithEvents txtDestination As System.Windows.Forms.TextBox
    Friend WithEvents btnConvert As System.Windows.Forms.Button
    Friend WithEvents txtLog As System.Windows.Forms.TextBox
    Friend WithEvents pgSettings As System.Windows.Forms.PropertyGrid

End Class
