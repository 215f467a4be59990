' Runs the firmware write sequence behind the main form's write button and controls that form's
' two buttons. Btn_Write_Job finds the target's COM port, checks its destination against supported
' versions, then runs the channel plan, main CPU, FPGA (some targets), RmCPU and reset steps in
' that order. Every failure path reaches ErrorHandler, which closes the port, restores the buttons
' and reports a code. Only full success leaves early, with a message for each target. Shared
' variables such as TargetType and strSelectDestination are set along the way.
Option Explicit On
Option Strict On
Imports VB = Microsoft.VisualBasic
'Module for Button Contorl
Module modButton
	'Initialize
	Public Sub InitButton()
		' Only visibility is set here; enabled state is left as it was.
		With frmMain
			.BtnWrite.Visible = True
			.BtnExit.Visible = True
		End With
	End Sub
	'Enabled
	Public Sub ControlEnabledButton(ByVal bWrite As Boolean, ByVal bExit As Boolean)
		With frmMain
			.BtnWrite.Enabled = bWrite
			.BtnExit.Enabled = bExit
		End With
	End Sub
	'Visible
	Public Sub ControlVisibleButton(ByVal bWrite As Boolean, ByVal bExit As Boolean)
		With frmMain
			.BtnWrite.Visible = bWrite
			.BtnExit.Visible = bExit
		End With
	End Sub
	
	Public Sub Btn_Write_Job()
		Dim TmpErrorNo As Short
        Dim strTmpComPort As String
        ' A one-element array filled by GetDestination and handed to CheckDestination.
        Dim Destination(0) As Integer
        Dim strSelectVersion As String
        Dim bSelectComPort As Boolean

		TmpErrorNo = 0
		strTmpComPort = ""
		strSelectVersion = ""
		bSelectComPort = False
		
		' Any runtime error from here on also jumps to ErrorHandler.
		On Error GoTo ErrorHandler
		
		InitDefaultTarget()
		' The buttons stay hidden while the job runs and are shown again on both the success and
		' the error path.
		ControlVisibleButton(False, False)
		ControlVisibleProgressBar(True)
        ControlBarStyleProgressBar(STYLE_MARQUEE)
		PutProgressBarMsg("Now connecting...")
		' TargetType is taken from TmpTarget only once a port has been found; otherwise the job
		' reports MSG_ERR_CONNECT.
		If (GetUseComNo(TmpTarget, strTmpComPort)) = True Then
			strSelectComPort = strTmpComPort
			bSelectComPort = True
		End If
		If bSelectComPort = True Then
			TargetType = TmpTarget
		Else
			TmpErrorNo = MSG_ERR_CONNECT
			GoTo ErrorHandler
		End If
		
        ControlBarStyleProgressBar(STYLE_BLOCKS)
		
		If GetDestination(strTmpComPort, Destination) = True Then
			'Destinationが取れた場合
			
			If CheckDestination(strTmpComPort, Destination, strSelectVersion) = True Then
				'適応バージョンの場合
				strSelectDestination = strSelectVersion
			Else
				'適応外バージョンの場合
				strSelectDestination = "Nothing"
				TmpErrorNo = MSG_ERR_DESTINATION
				GoTo ErrorHandler
			End If
		Else
			'Destinationが取れなかった場合
			PortClose()
			' When the retry path fails, either at ReWrite_MainCPU or at the second destination
			' read, the code is MSG_ERR_UPDATE, not MSG_ERR_DESTINATION.
			If ReWrite_MainCPU(TargetType) = True Then
				'現状のブートローダーでは範囲外にアクセスする書き込みを行うとDestinationを取りにいけないので
				'MainCPUを書き込み、Destination取得を再試行する
				If GetDestination(strTmpComPort, Destination) = True Then
					'Destinationが取れた場合は適応バージョンかどうかチェックする
					If CheckDestination(strTmpComPort, Destination, strSelectVersion) = True Then
						'適応バージョンの場合
						strSelectDestination = strSelectVersion
					Else
						'適応外バージョンの場合
						strSelectDestination = "Nothing"
						TmpErrorNo = MSG_ERR_DESTINATION
						GoTo ErrorHandler
					End If
				Else
					'Destinationが取れなかった場合
					TmpErrorNo = MSG_ERR_UPDATE
					GoTo ErrorHandler
				End If
			Else
				TmpErrorNo = MSG_ERR_UPDATE
				GoTo ErrorHandler
			End If
		End If
		
		PortClose()
		
		'バージョンAタイプの場合、Band_CodeとDestinationを整合する必要がある為、ここでチェック
		
		If SubWriteChannelPlan(TargetType, TmpErrorNo, strSelectDestination) = False Then
			' Any code the step left in TmpErrorNo is replaced, and with no GoTo, control falls
			' through to ErrorHandler.
			TmpErrorNo = MSG_ERR_UPDATE
		Else
			Select Case TargetType
				Case TARGET_CYRAVAN_B01, TARGET_CYRAVAN_P01, TARGET_DWM_01, TARGET_CYRAVAN_B01_E, TARGET_CYRAVAN_P01_E, TARGET_CYRAVAN_B01N, TARGET_DWM_02N, TARGET_DWM_03N, TARGET_CYRAVAN_B03R
					If Check_BandcodeAndDestination(TargetType) = False Then
						TmpErrorNo = MSG_ERR_UPDATE
						GoTo ErrorHandler
					End If
			End Select
			
            If SubWriteMainCPU(TargetType, TmpErrorNo) = False Then
                TmpErrorNo = MSG_ERR_UPDATE

            Else
                Select Case TargetType
                    ' This list differs from the band code check list: it adds TARGET_DWR_S01D and
                    ' leaves out TARGET_DWM_01 and both _E targets.
                    Case TARGET_CYRAVAN_B01, TARGET_DWR_S01D, TARGET_CYRAVAN_P01, TARGET_CYRAVAN_B01N, TARGET_DWM_02N, TARGET_DWM_03N, TARGET_CYRAVAN_B03R
                        If SubWriteFPGA(TargetType, TmpErrorNo) = False Then
                            TmpErrorNo = MSG_ERR_UPDATE
                            GoTo ErrorHandler
                        End If
                End Select

                ' Because of the ElseIf, SubResetMainCPU runs only after SubWriteRmCPU returns
                ' True.
                If SubWriteRmCPU(TargetType, TmpErrorNo) = False Then
                    TmpErrorNo = MSG_ERR_UPDATE

                ElseIf SubResetMainCPU(TmpErrorNo) = False Then
                    TmpErrorNo = MSG_ERR_UPDATE

                Else
                    '成功
                    ControlVisibleProgressBar(False)
                    SetProgressBarValue(0)
                    ControlVisibleButton(True, True)
                    PutProgressBarMsg("")

                    ' A TargetType with no case here finishes with no message.
                    Select Case TargetType

                        'IF-B03R_Updater for User Ver.1.1.1.0
                        Case TARGET_CYRAVAN_B01
                            SubMsg(MSG_COMPLETE_CYRAVAN_B01, "")
                        Case TARGET_DWR_S01D
                            SubMsg(MSG_COMPLETE_DWR_S01D, "")
                        Case TARGET_CYRAVAN_P01
                            SubMsg(MSG_COMPLETE_CYRAVAN_P01, "")
                        Case TARGET_DWM_01
                            SubMsg(MSG_COMPLETE_DWM_01, "")
                        Case TARGET_CYRAVAN_B01_E
                            SubMsg(MSG_COMPLETE_CYRAVAN_B01_E, "")
                        Case TARGET_CYRAVAN_P01_E
                            SubMsg(MSG_COMPLETE_CYRAVAN_P01_E, "")
                        Case TARGET_CYRAVAN_B01N
                            SubMsg(MSG_COMPLETE_CYRAVAN_B01N, "")
                        Case TARGET_DWM_02N
                            SubMsg(MSG_COMPLETE_DWM_02N, "")
                        Case TARGET_DWM_03N
                            SubMsg(MSG_COMPLETE_DWM_03N, "")
                        Case TARGET_CYRAVAN_B03R
                            SubMsg(MSG_COMPLETE_CYRAVAN_B03R, "")

                        Case Else

                    End Select
                    ' This is the only exit that skips ErrorHandler; without it, success would
                    ' fall into error reporting.
                    Exit Sub
                End If
            End If
		End If
		
' A runtime error also lands here and is reported as a failed update (MSG_ERR_UPDATE).
ErrorHandler: 
		' After a GoTo, Err.Number is 0, so the earlier code is kept. For example, a failed
		' connect reports MSG_ERR_CONNECT.
		If Err.Number <> 0 Then TmpErrorNo = MSG_ERR_UPDATE
		PortClose()
		ControlVisibleProgressBar(False)
		ControlVisibleButton(True, True)
		PutProgressBarMsg("")
		SubMsg(TmpErrorNo, "")
	End Sub
	
	''' <summary>
	''' End follows Close and ends the process outright.
	''' </summary>
	Public Sub Btn_Exit_Job()
		'フォームを閉じる
		frmMain.Close()
		End
	End Sub
End Module
