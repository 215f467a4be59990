<Assembly: CollectionBehavior(DisableTestParallelization:=True)>

'The jobs, run through frmMain as the program joins it; Write against the unit stand-in
Public Class JobTests
	Implements IDisposable

	''' <summary>
	''' This is the program's default instance of frmMain, the same one the modules change through
	''' frmMain, so the tests read what the jobs did.
	''' </summary>
	Private ReadOnly Form As frmMain = Global.CyraVex.My.MyProject.Forms.frmMain

	''' <summary>
	''' Runs once before the first test, so the variable is set before any registry key is opened,
	''' and the new random folder hides keys left by earlier runs.
	''' </summary>
	Shared Sub New()
		'A registry of the tests' own, where only the stand-in registers
		Environment.SetEnvironmentVariable("MONO_REGISTRY_PATH", IO.Directory.CreateDirectory(IO.Path.Combine(IO.Path.GetTempPath(), IO.Path.GetRandomFileName())).FullName)
	End Sub

	''' <summary>
	''' xUnit builds a new instance for each test, so every test shows the form and Dispose closes
	''' it afterwards.
	''' </summary>
	Public Sub New()
		Form.Show()
	End Sub

	Public Sub Dispose() Implements IDisposable.Dispose
		Form.Close()
	End Sub

	'Runs a click and returns the text of the message box that it shows, closing the box
	Private Shared Function ReadMsg(ByVal Click As Action) As String
		Dim strText As String = Nothing

		' The click's message box is modal, so Click returns only after the box closes; this timer
		' keeps ticking inside that modal loop, finds the box by its non-public msgbox_text field,
		' keeps the text and closes the box.
		Using Tmr As New Timer With {.Interval = 100}
			AddHandler Tmr.Tick, Sub()
									 For Each Box As Form In Application.OpenForms
										 Dim Field = Box.GetType().GetField("msgbox_text", Reflection.BindingFlags.NonPublic Or Reflection.BindingFlags.Instance)
										 If Field IsNot Nothing Then
											 strText = CStr(Field.GetValue(Box))
											 Box.Close()
											 Exit For
										 End If
									 Next
								 End Sub
			Tmr.Start()
			Click()
		End Using
		' Stays Nothing if no such box appeared while Click ran.
		Return strText
	End Function

	'The image in the unit's flash, page by page, padded with &HFF
	Private Shared Sub AssertFlashHolds(ByVal Unit As CyraVexUnit.Unit, ByVal Chip As Integer, ByVal strImage As String)
		Dim Image As New IO.MemoryStream
		GetType(frmMain).Assembly.GetManifestResourceStream(strImage).CopyTo(Image)
		Dim PageCount As Integer = CInt(Image.Length - 1) \ MAIN_CPU_PAGE_SIZE + 1
		' The expected bytes are the image followed by &HFF to the end of its last page, compared
		' with the unit's pages from address 0 upward.
		Assert.Equal(Image.ToArray().Concat(Enumerable.Repeat(CByte(&HFF), PageCount * MAIN_CPU_PAGE_SIZE - CInt(Image.Length))),
					 Enumerable.Range(0, PageCount).SelectMany(Function(Page) Unit.FlashPage(Chip, Page * MAIN_CPU_PAGE_SIZE)))
	End Sub

	<Fact>
	Public Sub Start_ShowsBothButtonsAndHidesTheProgressBar()
		Assert.True(Form.BtnWrite.Visible)
		Assert.True(Form.BtnExit.Visible)
		Assert.False(Form.PrgBar.Visible)
		Assert.False(Form.LblPrgMsg.Visible)
	End Sub

	<Fact>
	Public Sub VersionAndDetail_ShowMessages11And103()
		Assert.Equal("CYRAVAN-B03R 1.03 Updater", ReadMsg(AddressOf Form.MnuVersionVersion.PerformClick))
		Assert.StartsWith("CYRAVAN-B03R Version 1.03 Updater", ReadMsg(AddressOf Form.MnuVersionDetail.PerformClick))
	End Sub

	<Fact>
	Public Sub Exit_EndsTheProgram()
		'End ends the whole process, so the click runs in a child: ExitChild.Main
		Dim Child = Process.Start(New ProcessStartInfo("mono", """" & GetType(JobTests).Assembly.Location & """") With {.UseShellExecute = False})
		' The one-minute limit keeps a hung child from blocking the run.
		Assert.True(Child.WaitForExit(60000))
		Assert.Equal(0, Child.ExitCode)
	End Sub

	<Fact>
	Public Sub Write_UpdatesAUnitAtCE36()
		' Destination and band code are both CE36, which maps to CE3338, so the write must fill
		' all three flash images, send TYPE_CH_PLAN_CE3338 and leave the boot loader.
		Using Unit As New CyraVexUnit.Unit(CH_PLAN_CE36, CH_PLAN_CE36, False)
			Assert.StartsWith("Firmware of CYRAVAN-B03R was updated to 1.03.", ReadMsg(AddressOf Form.BtnWrite.PerformClick))
			AssertFlashHolds(Unit, TYPE_MAIN_CPU, RES_MAIN_CPU)
			AssertFlashHolds(Unit, TYPE_FPGA, RES_FPGA)
			AssertFlashHolds(Unit, TYPE_RM_CPU, RES_RM_CPU)
			Assert.Equal(CInt(TYPE_CH_PLAN_CE3338), Unit.ChannelPlan)
			Assert.False(Unit.BootLoader)
			Assert.Equal("CE3338", strSelectDestination)
			Assert.Contains("Destination: CE3338" & vbCrLf & vbCrLf & "COM Port: " & Unit.PortName, ReadMsg(AddressOf Form.MnuVersionDetail.PerformClick))
		End Using
	End Sub

	<Fact>
	Public Sub Write_RecoversAUnitLeftInItsBootLoader()
		' A unit in its boot loader gives no answer to application commands, so those requests
		' time out; the job must still end in the update message with the unit back in its
		' application.
		Using Unit As New CyraVexUnit.Unit(CH_PLAN_CE36, CH_PLAN_CE36, True)
			Assert.StartsWith("Firmware of CYRAVAN-B03R was updated to 1.03.", ReadMsg(AddressOf Form.BtnWrite.PerformClick))
			Assert.False(Unit.BootLoader)
		End Using
	End Sub

	<Fact>
	Public Sub Write_WithNoUnitEndsInMessage100()
		' No Unit is created, so the test registry holds no device instance and no port is found.
		Assert.StartsWith("Please identify connection between CYRAVAN-B03R and PC.", ReadMsg(AddressOf Form.BtnWrite.PerformClick))
		Assert.True(Form.BtnWrite.Visible)
	End Sub

	<Fact>
	Public Sub Write_WithAnUnknownDestinationEndsInMessage101()
		Using Unit As New CyraVexUnit.Unit(0, 0, False)
			Assert.Equal("Unknown destination was detected.", ReadMsg(AddressOf Form.BtnWrite.PerformClick))
			Assert.Equal("Nothing", strSelectDestination)
		End Using
	End Sub

	<Fact>
	Public Sub Write_WithTheBandCodeOfAnotherDestinationEndsInMessage102BeforeAnyFlashWrite()
		' Band code U3032 maps to U3040 while the destination maps to CE3338, so the band check
		' fails; main CPU page 0 still reading all &HFF shows the check ran before any flash
		' write.
		Using Unit As New CyraVexUnit.Unit(CH_PLAN_CE36, CH_PLAN_U3032, False)
			Assert.StartsWith("An error occurred during update.", ReadMsg(AddressOf Form.BtnWrite.PerformClick))
			Assert.All(Unit.FlashPage(TYPE_MAIN_CPU, 0), Sub(Value) Assert.Equal(CByte(&HFF), Value))
			Assert.False(Unit.BootLoader)
		End Using
	End Sub
End Class

'The Exit test's child process: opens frmMain and clicks Exit, whose End ends the process with 0
Module ExitChild
	Function Main() As Integer
		Dim Form As frmMain = Global.CyraVex.My.MyProject.Forms.frmMain
		Form.Show()
		' If the click returned, Main would go on to return 1 and the test would see a nonzero
		' exit code.
		Form.BtnExit.PerformClick()
		Return 1
	End Function
End Module
