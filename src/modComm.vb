'Module for the serial link to the unit
Module modComm
	'One port serves the whole program
	Public ComPort As New IO.Ports.SerialPort

	'Find the unit's port in the registry and open it
	Public Function GetUseComNo(ByRef Target As Short, ByRef strComPort As String) As Boolean
		Dim KeyUsb As Microsoft.Win32.RegistryKey
		Dim KeyDevice As Microsoft.Win32.RegistryKey
		Dim strPort As String
		Dim i As Integer

		' Walks each device key under PATH_REG and each instance beneath it; the first instance
		' whose device description equals STR_DEVICE_DESCRIPTOR_TX and whose port opens wins, and
		' a port that will not open moves the search on to the next instance.
		KeyUsb = Microsoft.Win32.Registry.LocalMachine.OpenSubKey(PATH_REG)
		If KeyUsb Is Nothing Then Return False
		For Each strDevice As String In KeyUsb.GetSubKeyNames()
			KeyDevice = KeyUsb.OpenSubKey(strDevice)
			For Each strInstance As String In KeyDevice.GetSubKeyNames()
				If CStr(KeyDevice.OpenSubKey(strInstance).GetValue(STR_DEVICE_DESC, "")) = STR_DEVICE_DESCRIPTOR_TX Then
					strPort = CStr(KeyDevice.OpenSubKey(strInstance & PATH_DEVICE_PARAM).GetValue(STR_PORTNAME, ""))
					For i = 1 To MAX_PORT_OPEN
						' The port is only probed: it is closed again at once and just its name
						' goes back through strComPort.
						If PortOpen(strPort, ParityODD) = True Then
							PortClose()
							strComPort = strPort
							Return True
						End If
					Next
				End If
			Next
		Next
		Return False
	End Function

	'Open with a settings string: ParityODD (application) or ParityNONE (boot loader)
	Public Function PortOpen(ByVal strPort As String, ByVal strSettings As String) As Boolean
		' strSettings reads baud,parity,databits,stopbits; any parity letter but "O" gives no
		' parity, and the stop-bit number is cast straight to the StopBits enum.
		Dim strParam() As String = strSettings.Split(","c)

		' Closing first lets the single shared port be reopened under another name or with other
		' settings.
		PortClose()
		Try
			With ComPort
				.PortName = strPort
				.BaudRate = CInt(strParam(0))
				.Parity = If(strParam(1) = "O", IO.Ports.Parity.Odd, IO.Ports.Parity.None)
				.DataBits = CInt(strParam(2))
				.StopBits = CType(CInt(strParam(3)), IO.Ports.StopBits)
				' ReadByte in SendCommand waits at most 500 ms for each byte before raising
				' TimeoutException.
				.ReadTimeout = 500
				.Open()
			End With
			Return True
		Catch
			Return False
		End Try
	End Function

	'Close
	Public Sub PortClose()
		If ComPort.IsOpen Then ComPort.Close()
	End Sub

	'Send a request; wait for RequestByteCount bytes and CR, or for ACK when RequestByteCount is 0
	Public Function SendCommand(ByVal TxData() As Byte, ByVal RequestByteCount As Integer) As Short
		Dim Retry As Integer
		Dim RxData As Integer

		ReadRequestByteCount = RequestByteCount
		For Retry = 1 To MAX_SEND_RETRY
			ComStatus = Sts_Send
			ByteCount = 0
			ComPort.DiscardInBuffer()
			ComPort.Write(TxData, 0, TxData.Length)
			ComStatus = Sts_Wait
			Try
				Do While ComStatus = Sts_Wait
					RxData = ComPort.ReadByte()
					' Example with RequestByteCount 3: three bytes fill RxBuffer(0) to
					' RxBuffer(2), then CR gives Sts_RcvCR; any other fourth byte gives Sts_NAK
					' and the request is sent again.
					If ByteCount < ReadRequestByteCount Then
						RxBuffer(ByteCount) = CByte(RxData)
						ByteCount = ByteCount + 1
					ElseIf ReadRequestByteCount > 0 And RxData = CODE_CR Then
						ComStatus = Sts_RcvCR
					ElseIf ReadRequestByteCount = 0 And RxData = CODE_ACK Then
						ComStatus = Sts_ACK
					Else
						ComStatus = Sts_NAK
					End If
				Loop
			Catch ex As TimeoutException
				' A silent unit ends this attempt like a NAK; after MAX_SEND_RETRY failed attempts
				' the result is RCV_FAIL.
				ComStatus = Sts_TimeOut
			End Try
			If ComStatus = Sts_RcvCR Or ComStatus = Sts_ACK Then Return RCV_ACK
		Next
		Return RCV_FAIL
	End Function
End Module
