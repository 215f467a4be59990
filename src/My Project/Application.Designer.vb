Namespace My
	'Starts the program with frmMain as its main form.
	Partial Friend Class MyApplication
		Public Sub New()
			MyBase.New(Global.Microsoft.VisualBasic.ApplicationServices.AuthenticationMode.Windows)
			Me.EnableVisualStyles = True
			Me.ShutdownStyle = Global.Microsoft.VisualBasic.ApplicationServices.ShutdownMode.AfterMainFormCloses
		End Sub

		Protected Overrides Sub OnCreateMainForm()
			Me.MainForm = Global.CyraVex.frmMain
		End Sub
	End Class
End Namespace
