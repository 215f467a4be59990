'Module for ProgressBar Control
Module modProgressBar
	'Visible
	Public Sub ControlVisibleProgressBar(ByVal bVisible As Boolean)
		With frmMain
			.PrgBar.Visible = bVisible
			.LblPrgMsg.Visible = bVisible
			' Refresh repaints at once instead of waiting for a paint message, so the change shows
			' even while the caller keeps working.
			.Refresh()
		End With
	End Sub
	'Style
	Public Sub ControlBarStyleProgressBar(ByVal intStyle As Integer)
		With frmMain
			' Any other style number leaves the current style as it was.
			Select Case intStyle
				Case STYLE_BLOCKS
					.PrgBar.Style = ProgressBarStyle.Blocks
				Case STYLE_CONTINUOUTS
					.PrgBar.Style = ProgressBarStyle.Continuous
				Case STYLE_MARQUEE
					.PrgBar.Style = ProgressBarStyle.Marquee
			End Select
			.PrgBar.Refresh()
		End With
	End Sub
	'Message
	Public Sub PutProgressBarMsg(ByVal strMsg As String)
		With frmMain
			.LblPrgMsg.Text = strMsg
			.LblPrgMsg.Refresh()
		End With
	End Sub
	'Value (0-100)
	Public Sub SetProgressBarValue(ByVal intValue As Integer)
		With frmMain
			' A value outside the bar's Minimum to Maximum range makes this setter throw
			' ArgumentOutOfRangeException.
			.PrgBar.Value = intValue
			.PrgBar.Refresh()
		End With
	End Sub
End Module
