'Main Form
Public Class frmMain
	''' <summary>
	''' The progress bar and its label stay hidden until something calls
	''' ControlVisibleProgressBar(True); the start test checks this state right after load.
	''' </summary>
	Private Sub frmMain_Load(ByVal sender As Object, ByVal e As EventArgs) Handles MyBase.Load
		InitButton()
		ControlVisibleProgressBar(False)
	End Sub

	''' <summary>
	''' Each handler only forwards to a job routine, so PerformClick in the tests runs exactly that
	''' job.
	''' </summary>
	Private Sub BtnWrite_Click(ByVal sender As Object, ByVal e As EventArgs) Handles BtnWrite.Click
		Btn_Write_Job()
	End Sub

	Private Sub BtnExit_Click(ByVal sender As Object, ByVal e As EventArgs) Handles BtnExit.Click
		Btn_Exit_Job()
	End Sub

	Private Sub MnuVersionVersion_Click(ByVal sender As Object, ByVal e As EventArgs) Handles MnuVersionVersion.Click
		SubMsg(MSG_VERSION, "")
	End Sub

	Private Sub MnuVersionDetail_Click(ByVal sender As Object, ByVal e As EventArgs) Handles MnuVersionDetail.Click
		SubMsg(MSG_VERSION_DETAIL, "")
	End Sub
End Class
