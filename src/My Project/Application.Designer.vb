Namespace My
	'Starts the program with frmMain as its main form.
	Partial Friend Class MyApplication
		Protected Overrides Sub OnCreateMainForm()
			Me.MainForm = Global.CyraVex.frmMain
		End Sub
	End Class
End Namespace
