'Module for the Update steps
Module modUpdate
	'Initialize Target
	Public Sub InitDefaultTarget()
		Target = DEF_TARGET
		TmpTarget = DEF_TARGET
	End Sub

	'Read the destination code from main EEPROM
	Public Function GetDestination(ByVal strPort As String, ByVal Destination() As Integer) As Boolean
		' The unit must be in its application, hence the odd-parity settings; the page requested
		' is EEP_CH_PLAN_ADR \ page size and the byte taken is at EEP_CH_PLAN_ADR Mod page size,
		' so with a page size of 64 and address 130, page 2 is read and RxBuffer(2) is taken.
		If PortOpen(strPort, ParityODD) = False Then Return False
		If SendCommand(New Byte() {CMD_READ_MAIN_EEPROM_PAGE, EEP_CH_PLAN_ADR \ MAIN_CPU_PAGE_SIZE}, MAIN_CPU_PAGE_SIZE) <> RCV_ACK Then Return False
		Destination(0) = RxBuffer(EEP_CH_PLAN_ADR Mod MAIN_CPU_PAGE_SIZE)
		Return True
	End Function

	'Name the destination of a CH_PLAN_ code
	Public Function CheckDestination(ByVal strPort As String, ByVal Destination() As Integer, ByRef strVersion As String) As Boolean
		' Several channel-plan codes share one destination name; a code in none of the cases
		' returns False and leaves strVersion unchanged.
		Select Case Destination(0)
			Case CH_PLAN_CE21, CH_PLAN_CE24, CH_PLAN_CE27
				strVersion = STR_CE2138
			Case CH_PLAN_CE33, CH_PLAN_CE36, CH_PLAN_CE38
				strVersion = STR_CE3338
			Case CH_PLAN_CE42, CH_PLAN_CE45, CH_PLAN_CE48
				strVersion = STR_CE4248
			Case CH_PLAN_CE51, CH_PLAN_CE54, CH_PLAN_CE57
				strVersion = STR_CE5157
			Case CH_PLAN_CE62, CH_PLAN_CE67
				strVersion = STR_CE6267
			Case CH_PLAN_U1416, CH_PLAN_U1820, CH_PLAN_U2224
				strVersion = STR_U1424
			Case CH_PLAN_U3032, CH_PLAN_U3436, CH_PLAN_U3840
				strVersion = STR_U3040
			Case CH_PLAN_U4244, CH_PLAN_U4648, CH_PLAN_U5052
				strVersion = STR_U4250
			Case CH_PLAN_JB
				strVersion = STR_JB
			Case CH_PLAN_J1, CH_PLAN_J2, CH_PLAN_J3, CH_PLAN_J4
				strVersion = STR_J1234B
			Case CH_PLAN_CN29, CH_PLAN_CN32, CH_PLAN_CN35
				strVersion = STR_CN2935
			Case CH_PLAN_J1316, CH_PLAN_J1720, CH_PLAN_J2124, CH_PLAN_J1324
				strVersion = STR_J_WL
			Case CH_PLAN_J2932, CH_PLAN_J3336, CH_PLAN_J3740, CH_PLAN_J2940
				strVersion = STR_J_WM
			Case CH_PLAN_J4144, CH_PLAN_J4548, CH_PLAN_J4952, CH_PLAN_J53, CH_PLAN_J4153
				strVersion = STR_J_WH
			Case CH_PLAN_J1_2L, CH_PLAN_J1_2M, CH_PLAN_J1_2H, CH_PLAN_J1_2G
				strVersion = STR_J_1_2G
			Case Else
				Return False
		End Select
		Return True
	End Function

	'Write the channel plan of the destination
	Public Function SubWriteChannelPlan(ByVal Target As Short, ByRef ErrorNo As Short, ByVal strDestination As String) As Boolean
		Dim ChPlan As Short

		' strDestination must be one of the names CheckDestination produces; any other value fails
		' with MSG_ERR_CH_DEST before the port is touched.
		Select Case strDestination
			Case STR_CE2138
				ChPlan = TYPE_CH_PLAN_CE2138
			Case STR_CE3338
				ChPlan = TYPE_CH_PLAN_CE3338
			Case STR_CE4248
				ChPlan = TYPE_CH_PLAN_CE4248
			Case STR_CE5157
				ChPlan = TYPE_CH_PLAN_CE5157
			Case STR_CE6267
				ChPlan = TYPE_CH_PLAN_CE6267
			Case STR_U1424
				ChPlan = TYPE_CH_PLAN_U1424
			Case STR_U3040
				ChPlan = TYPE_CH_PLAN_U3040
			Case STR_U4250
				ChPlan = TYPE_CH_PLAN_U4250
			Case STR_JB
				ChPlan = TYPE_CH_PLAN_JB
			Case STR_J1234B
				ChPlan = TYPE_CH_PLAN_J1234B
			Case STR_CN2935
				ChPlan = TYPE_CH_PLAN_CN2935
			Case STR_J_WL
				ChPlan = TYPE_CH_PLAN_J_WL
			Case STR_J_WM
				ChPlan = TYPE_CH_PLAN_J_WM
			Case STR_J_WH
				ChPlan = TYPE_CH_PLAN_J_WH
			Case STR_J_1_2G
				ChPlan = TYPE_CH_PLAN_J_1_2G
			Case Else
				ErrorNo = MSG_ERR_CH_DEST
				Return False
		End Select
		PutProgressBarMsg("Writing channel plan...")
		' OrElse skips the send when the port does not open, and both failures report
		' MSG_ERR_CH_WRITE; the unit answers this two-byte command with a bare ACK.
		If PortOpen(strSelectComPort, ParityODD) = False OrElse SendCommand(New Byte() {CHANNEL_PLAN, ChPlan}, 0) <> RCV_ACK Then
			ErrorNo = MSG_ERR_CH_WRITE
			Return False
		End If
		Return True
	End Function

	'The band code in TX EEPROM must name the selected destination
	Public Function Check_BandcodeAndDestination(ByVal Target As Short) As Boolean
		Dim BandCode(0) As Integer
		Dim strBand As String = ""

		If PortOpen(strSelectComPort, ParityODD) = False Then Return False
		If SendCommand(New Byte() {CMD_TX_READ_EEPROM_PAGE, 0}, MAX_TX_EEPROM_PAGE) <> RCV_ACK Then Return False
		' The first byte of TX EEPROM page 0 is taken as a channel-plan code; the check passes
		' only if it names the same destination as strSelectDestination, so a band code of another
		' destination, or an unknown one, fails.
		BandCode(0) = RxBuffer(0)
		Return CheckDestination(strSelectComPort, BandCode, strBand) AndAlso strBand = strSelectDestination
	End Function

	'Main CPU: enter the boot loader, then write and verify
	Public Function SubWriteMainCPU(ByVal Target As Short, ByRef ErrorNo As Short) As Boolean
		PutProgressBarMsg("Writing main CPU...")
		' The image is loaded before the boot loader is entered, so a missing resource fails while
		' the unit still runs its application.
		If LoadFlashRom(RES_MAIN_CPU, ErrorNo) = False Then Return False
		' ENTER_BOOT_LOADER goes out with application settings; WriteFlashRom then reopens the
		' port with ParityNONE for the boot loader.
		If PortOpen(strSelectComPort, ParityODD) = False OrElse SendCommand(New Byte() {ENTER_BOOT_LOADER}, 0) <> RCV_ACK Then
			ErrorNo = MSG_ERR_CPU_BOOT1
			Return False
		End If
		Return WriteFlashRom(TYPE_MAIN_CPU, ErrorNo, MSG_ERR_CPU_WRITE, MSG_ERR_CPU_READ, MSG_ERR_CPU_VERIFY)
	End Function

	'Main CPU of a unit left in its boot loader: write and verify, then back to the application
	Public Function ReWrite_MainCPU(ByVal Target As Short) As Boolean
		Dim ErrorNo As Short

		PutProgressBarMsg("Recovering main CPU...")
		' No ENTER_BOOT_LOADER is sent here, because the unit already waits in its boot loader;
		' AndAlso stops at the first failing step, and ErrorNo stays local, so the caller only
		' sees False.
		Return LoadFlashRom(RES_MAIN_CPU, ErrorNo) AndAlso WriteFlashRom(TYPE_MAIN_CPU, ErrorNo, MSG_ERR_CPU_WRITE, MSG_ERR_CPU_READ, MSG_ERR_CPU_VERIFY) AndAlso SubResetMainCPU(ErrorNo)
	End Function

	'FPGA, still in the boot loader
	Public Function SubWriteFPGA(ByVal Target As Short, ByRef ErrorNo As Short) As Boolean
		PutProgressBarMsg("Writing FPGA...")
		' No mode change is sent: this needs the unit still in its boot loader and the port as the
		' previous WriteFlashRom left it.
		Return LoadFlashRom(RES_FPGA, ErrorNo) AndAlso WriteFlashRom(TYPE_FPGA, ErrorNo, MSG_ERR_FPGA_WRITE, MSG_ERR_FPGA_READ, MSG_ERR_FPGA_READ)
	End Function

	'RM CPU, still in the boot loader
	Public Function SubWriteRmCPU(ByVal Target As Short, ByRef ErrorNo As Short) As Boolean
		PutProgressBarMsg("Writing RM CPU...")
		Return LoadFlashRom(RES_RM_CPU, ErrorNo) AndAlso WriteFlashRom(TYPE_RM_CPU, ErrorNo, MSG_ERR_RM_WRITE, MSG_ERR_RM_READ, MSG_ERR_RM_READ)
	End Function

	'Leave the boot loader for the application
	Public Function SubResetMainCPU(ByRef ErrorNo As Short) As Boolean
		' Goes out over the port in boot loader settings, as WriteFlashRom left it; the port is
		' closed only when the ACK arrives.
		If SendCommand(New Byte() {ENTER_APPLY}, 0) <> RCV_ACK Then
			ErrorNo = MSG_ERR_CPU_BOOT2
			Return False
		End If
		PortClose()
		Return True
	End Function

	'Load a firmware image into FlashRom, page by page, padded with &HFF
	Private Function LoadFlashRom(ByVal strImage As String, ByRef ErrorNo As Short) As Boolean
		Dim Image As New IO.MemoryStream
		Dim Page As Integer
		Dim i As Integer

		Try
			' GetManifestResourceStream returns Nothing for an unknown name, so CopyTo fails and
			' control lands in this Catch.
			Reflection.Assembly.GetExecutingAssembly().GetManifestResourceStream(strImage).CopyTo(Image)
		Catch
			ErrorNo = MSG_ERR_RESOURCE_READ
			Return False
		End Try
		' The page count rounds up: a 300-byte image in 128-byte pages gives an upper bound of
		' 299\128 = 2, so three pages, the last holding 44 image bytes and 84 of &HFF; an empty
		' image gives one page of all &HFF.
		ReDim FlashRom(CInt((Image.Length - 1) \ MAIN_CPU_PAGE_SIZE))
		ReDim ReadFlashRom(UBound(FlashRom))
		For Page = 0 To UBound(FlashRom)
			FlashRom(Page).Initialize()
			ReadFlashRom(Page).Initialize()
			FlashRom(Page).PageStartAddress = Page * MAIN_CPU_PAGE_SIZE
			For i = 0 To MAIN_CPU_PAGE_SIZE - 1
				FlashRom(Page).data(i) = &HFF
				' GetBuffer can be longer than the stream, so the Length check, not the buffer
				' size, decides where padding starts.
				If Page * MAIN_CPU_PAGE_SIZE + i < Image.Length Then FlashRom(Page).data(i) = Image.GetBuffer()(Page * MAIN_CPU_PAGE_SIZE + i)
			Next
		Next
		Return True
	End Function

	'Write FlashRom to Chip in the boot loader, read each page back into ReadFlashRom and compare
	Private Function WriteFlashRom(ByVal Chip As Integer, ByRef ErrorNo As Short, ByVal ErrWrite As Short, ByVal ErrRead As Short, ByVal ErrVerify As Short) As Boolean
		Dim TxData() As Byte
		Dim Page As Integer
		Dim i As Integer

		' The boot loader talks with ParityNONE settings; after the loop the port stays open for
		' the next chip or for SubResetMainCPU.
		If PortOpen(strSelectComPort, ParityNONE) = False Then
			ErrorNo = MSG_ERR_COMPORT_OPEN
			Return False
		End If
		For Page = 0 To UBound(FlashRom)
			TxData = FlashCommand(CMD_WRITE_FLASH_PAGE, Chip, FlashRom(Page).PageStartAddress)
			' Each write is the 5-byte FlashCommand header followed by one whole page; ReDim
			' Preserve grows the array by one page and the loop fills that tail.
			ReDim Preserve TxData(TxData.Length + MAIN_CPU_PAGE_SIZE - 1)
			For i = 0 To MAIN_CPU_PAGE_SIZE - 1
				TxData(TxData.Length - MAIN_CPU_PAGE_SIZE + i) = FlashRom(Page).data(i)
			Next
			If SendCommand(TxData, 0) <> RCV_ACK Then
				ErrorNo = ErrWrite
				Return False
			End If
			' The same page is read back as page-size bytes plus CR; the first byte that differs
			' stops the whole write with ErrVerify and leaves the later pages unwritten.
			If SendCommand(FlashCommand(CMD_READ_FLASH_PAGE, Chip, FlashRom(Page).PageStartAddress), MAIN_CPU_PAGE_SIZE) <> RCV_ACK Then
				ErrorNo = ErrRead
				Return False
			End If
			ReadFlashRom(Page).PageStartAddress = FlashRom(Page).PageStartAddress
			For i = 0 To MAIN_CPU_PAGE_SIZE - 1
				ReadFlashRom(Page).data(i) = RxBuffer(i)
				If ReadFlashRom(Page).data(i) <> FlashRom(Page).data(i) Then
					ErrorNo = ErrVerify
					Return False
				End If
			Next
			' Percent by pages done: with 3 pages the bar shows 33, 66 and then 100, because
			' integer division rounds down.
			SetProgressBarValue((Page + 1) * 100 \ (UBound(FlashRom) + 1))
		Next
		Return True
	End Function

	'Command, chip and PageStartAddress (3 bytes, high first)
	Private Function FlashCommand(ByVal Cmd As Byte, ByVal Chip As Integer, ByVal Address As Integer) As Byte()
		' Example: address &H012345 gives Cmd, Chip, &H01, &H23, &H45; anything above 24 bits is
		' dropped.
		Return New Byte() {Cmd, Chip, (Address >> 16) And &HFF, (Address >> 8) And &HFF, Address And &HFF}
	End Function
End Module
