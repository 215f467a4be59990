' Stand-in for the CYRAVAN-B03R unit, a device that can't be had here; no part of the program.
' It opens a pty, registers it as the unit's USB driver would (HKLM PATH_REG & PATH_UNIT) and answers
' the unit's serial protocol from what it keeps: main EEPROM, TX EEPROM page 0, the channel plan it
' was sent and the flash pages of each chip. The tests start it in-process and read that state.
' Usage: mono CyraVexUnit.exe DESTINATION [BAND] [boot]   (CH_PLAN_ codes in hex: 2A is CE36)
Public Class Unit
	Implements IDisposable

	Public Const PATH_UNIT As String = "\Vid_054c&Pid_ffff"
	Private Declare Function grantpt Lib "libc" (ByVal fd As Integer) As Integer
	Private Declare Function unlockpt Lib "libc" (ByVal fd As Integer) As Integer
	Private Declare Function ptsname Lib "libc" (ByVal fd As Integer) As IntPtr

	Public ReadOnly PortName As String
	Public ReadOnly MainEeprom(MAX_MAIN_EEPROM_PAGE * MAIN_CPU_PAGE_SIZE - 1) As Byte
	Public ReadOnly TxEeprom(MAX_TX_EEPROM_PAGE - 1) As Byte
	Public ChannelPlan As Integer = -1
	Public BootLoader As Boolean
	Private ReadOnly Flash As New Dictionary(Of Integer, Byte())
	Private ReadOnly Master As IO.FileStream
	Private ReadOnly Slave As IO.FileStream

	Public Shared Sub Main(ByVal Args() As String)
		Dim Destination As Integer = Convert.ToInt32(Args(0), 16)
		Dim BandCode As Integer = Destination
		If Args.Length > 1 AndAlso Args(1) <> "boot" Then BandCode = Convert.ToInt32(Args(1), 16)
		Dim Unit As New Unit(Destination, BandCode, Args.Contains("boot"))
		Console.WriteLine("Unit stand-in on " & Unit.PortName & ", registered at HKLM\" & PATH_REG & PATH_UNIT &
			"\1; destination " & Hex(Destination) & ", band code " & Hex(BandCode) & If(Unit.BootLoader, ", in its boot loader", ""))
		Threading.Thread.Sleep(Threading.Timeout.Infinite)
	End Sub

	Public Sub New(ByVal Destination As Integer, ByVal BandCode As Integer, ByVal Boot As Boolean)
		Dim Fd As Integer

		MainEeprom(EEP_CH_PLAN_ADR) = CByte(Destination)
		TxEeprom(0) = CByte(BandCode)
		BootLoader = Boot
		Master = New IO.FileStream("/dev/ptmx", IO.FileMode.Open, IO.FileAccess.ReadWrite, IO.FileShare.ReadWrite, 1)
		Fd = Master.SafeFileHandle.DangerousGetHandle().ToInt32()
		grantpt(Fd)
		unlockpt(Fd)
		PortName = Runtime.InteropServices.Marshal.PtrToStringAnsi(ptsname(Fd))
		'Kept open, so that the program may open and close the port as often as it likes
		Slave = New IO.FileStream(PortName, IO.FileMode.Open, IO.FileAccess.ReadWrite, IO.FileShare.ReadWrite, 1)
		With Microsoft.Win32.Registry.LocalMachine.CreateSubKey(PATH_REG & PATH_UNIT & "\1")
			.SetValue(STR_DEVICE_DESC, STR_DEVICE_DESCRIPTOR_TX)
			.CreateSubKey(PATH_DEVICE_PARAM.Substring(1)).SetValue(STR_PORTNAME, PortName)
		End With
		Call New Threading.Thread(AddressOf Serve) With {.IsBackground = True}.Start()
	End Sub

	'A flash page as the unit keeps it; never written: &HFF
	Public Function FlashPage(ByVal Chip As Integer, ByVal Address As Integer) As Byte()
		If Flash.ContainsKey(Chip << 24 Or Address) Then Return Flash(Chip << 24 Or Address)
		Return Enumerable.Repeat(CByte(&HFF), MAIN_CPU_PAGE_SIZE).ToArray()
	End Function

	'Answer each request; a command of the other mode gets no answer
	Private Sub Serve()
		Dim Cmd As Integer
		Dim Key As Integer
		Dim Page As Integer

		Try
			Do
				Cmd = Master.ReadByte()
				If BootLoader Then
					Select Case Cmd
						Case CMD_WRITE_FLASH_PAGE
							Key = BitConverter.ToInt32(Receive(4).Reverse().ToArray(), 0)
							Flash(Key) = Receive(MAIN_CPU_PAGE_SIZE)
							Answer("flash chip " & (Key >> 24) & " address " & Hex(Key And &HFFFFFF) & " written", {CODE_ACK})
						Case CMD_READ_FLASH_PAGE
							Key = BitConverter.ToInt32(Receive(4).Reverse().ToArray(), 0)
							Answer("flash chip " & (Key >> 24) & " address " & Hex(Key And &HFFFFFF) & " read", FlashPage(Key >> 24, Key And &HFFFFFF).Concat({CODE_CR}))
						Case ENTER_APPLY
							BootLoader = False
							Answer("application entered", {CODE_ACK})
					End Select
				Else
					Select Case Cmd
						Case CMD_READ_MAIN_EEPROM_PAGE
							Page = Receive(1)(0)
							Answer("main EEPROM page " & Page & " read", MainEeprom.Skip(Page * MAIN_CPU_PAGE_SIZE).Take(MAIN_CPU_PAGE_SIZE).Concat({CODE_CR}))
						Case CMD_TX_READ_EEPROM_PAGE
							Page = Receive(1)(0)
							Answer("TX EEPROM page " & Page & " read", TxEeprom.Concat({CODE_CR}))
						Case CHANNEL_PLAN
							ChannelPlan = Receive(1)(0)
							Answer("channel plan " & ChannelPlan & " written", {CODE_ACK})
						Case ENTER_BOOT_LOADER
							BootLoader = True
							Answer("boot loader entered", {CODE_ACK})
					End Select
				End If
			Loop Until Cmd < 0
		Catch ex As IO.IOException
		End Try
		Master.Close()
	End Sub

	Private Function Receive(ByVal Count As Integer) As Byte()
		Dim Data(Count - 1) As Byte
		Dim Done As Integer

		Do While Done < Count
			Done = Done + Master.Read(Data, Done, Count - Done)
		Loop
		Return Data
	End Function

	Private Sub Answer(ByVal strLog As String, ByVal Data As IEnumerable(Of Byte))
		Console.WriteLine(strLog)
		Master.Write(Data.ToArray(), 0, Data.Count())
		Master.Flush()
	End Sub

	'Unregister and let go of the pty
	Public Sub Dispose() Implements IDisposable.Dispose
		Microsoft.Win32.Registry.LocalMachine.DeleteSubKeyTree(PATH_REG & PATH_UNIT)
		Slave.Close()
	End Sub
End Class
