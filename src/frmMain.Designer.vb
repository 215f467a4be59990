<Global.Microsoft.VisualBasic.CompilerServices.DesignerGenerated()> _
Partial Class frmMain
	Inherits System.Windows.Forms.Form

	Private components As System.ComponentModel.IContainer

	'Form overrides dispose to clean up the component list.
	Protected Overrides Sub Dispose(ByVal disposing As Boolean)
		If disposing AndAlso components IsNot Nothing Then
			components.Dispose()
		End If
		MyBase.Dispose(disposing)
	End Sub

	<System.Diagnostics.DebuggerStepThrough()> _
	Private Sub InitializeComponent()
		Me.MnuMain = New System.Windows.Forms.MenuStrip()
		Me.MnuVersion = New System.Windows.Forms.ToolStripMenuItem()
		Me.MnuVersionVersion = New System.Windows.Forms.ToolStripMenuItem()
		Me.MnuVersionDetail = New System.Windows.Forms.ToolStripMenuItem()
		Me.BtnWrite = New System.Windows.Forms.Button()
		Me.BtnExit = New System.Windows.Forms.Button()
		Me.PrgBar = New System.Windows.Forms.ProgressBar()
		Me.LblPrgMsg = New System.Windows.Forms.Label()
		Me.MnuMain.SuspendLayout()
		Me.SuspendLayout()
		'
		'MnuMain
		'
		Me.MnuMain.Items.AddRange(New System.Windows.Forms.ToolStripItem() {Me.MnuVersion})
		Me.MnuMain.Name = "MnuMain"
		'
		'MnuVersion
		'
		Me.MnuVersion.DropDownItems.AddRange(New System.Windows.Forms.ToolStripItem() {Me.MnuVersionVersion, Me.MnuVersionDetail})
		Me.MnuVersion.Name = "MnuVersion"
		Me.MnuVersion.Text = "Version"
		'
		'MnuVersionVersion
		'
		Me.MnuVersionVersion.Name = "MnuVersionVersion"
		Me.MnuVersionVersion.Text = "Version"
		'
		'MnuVersionDetail
		'
		Me.MnuVersionDetail.Name = "MnuVersionDetail"
		Me.MnuVersionDetail.Text = "Detail"
		'
		'BtnWrite
		'
		Me.BtnWrite.Location = New System.Drawing.Point(40, 50)
		Me.BtnWrite.Name = "BtnWrite"
		Me.BtnWrite.Size = New System.Drawing.Size(110, 40)
		Me.BtnWrite.Text = "Write"
		'
		'BtnExit
		'
		Me.BtnExit.Location = New System.Drawing.Point(190, 50)
		Me.BtnExit.Name = "BtnExit"
		Me.BtnExit.Size = New System.Drawing.Size(110, 40)
		Me.BtnExit.Text = "Exit"
		'
		'PrgBar
		'
		Me.PrgBar.Location = New System.Drawing.Point(20, 110)
		Me.PrgBar.Name = "PrgBar"
		Me.PrgBar.Size = New System.Drawing.Size(300, 20)
		'
		'LblPrgMsg
		'
		Me.LblPrgMsg.Location = New System.Drawing.Point(20, 135)
		Me.LblPrgMsg.Name = "LblPrgMsg"
		Me.LblPrgMsg.Size = New System.Drawing.Size(300, 20)
		'
		'frmMain
		'
		Me.ClientSize = New System.Drawing.Size(340, 170)
		Me.Controls.Add(Me.BtnWrite)
		Me.Controls.Add(Me.BtnExit)
		Me.Controls.Add(Me.PrgBar)
		Me.Controls.Add(Me.LblPrgMsg)
		Me.Controls.Add(Me.MnuMain)
		Me.FormBorderStyle = System.Windows.Forms.FormBorderStyle.FixedSingle
		Me.MainMenuStrip = Me.MnuMain
		Me.MaximizeBox = False
		Me.Name = "frmMain"
		Me.Text = "CYRAVAN-B03R Updater"
		Me.MnuMain.ResumeLayout(False)
		Me.MnuMain.PerformLayout()
		Me.ResumeLayout(False)
		Me.PerformLayout()
	End Sub

	Friend WithEvents MnuMain As System.Windows.Forms.MenuStrip
	Friend WithEvents MnuVersion As System.Windows.Forms.ToolStripMenuItem
	Friend WithEvents MnuVersionVersion As System.Windows.Forms.ToolStripMenuItem
	Friend WithEvents MnuVersionDetail As System.Windows.Forms.ToolStripMenuItem
	Friend WithEvents BtnWrite As System.Windows.Forms.Button
	Friend WithEvents BtnExit As System.Windows.Forms.Button
	Friend WithEvents PrgBar As System.Windows.Forms.ProgressBar
	Friend WithEvents LblPrgMsg As System.Windows.Forms.Label
End Class
