''' <summary>
''' Holds the shared definitions and global state for a tool that talks to wireless devices over a
''' serial COM port. It covers port settings, message codes, device target numbers, registry key
''' pieces for finding a device's port, channel-plan codes, protocol command bytes and reply states.
''' Because a Module's members need no qualifier, every constant and variable here is visible
''' everywhere, and the public variables act as one shared state for the whole process. The page
''' structures and the arrays built from them hold no storage until they are sized, so they must be
''' allocated and initialised before use.
''' </summary>
Module modDefine
    '===================================
    ' App
    '===================================
    Public Const STR_GUI_VERSION As String = "1.00"
    Public Const STR_VER_DATE As String = "200121A"
    Public Const STR_REV As String = "rev.2"
    ''' <summary>
    ''' DEF_TARGET refers to a constant declared further down; VB resolves constant references
    ''' within a module regardless of order, so its value is 14.
    ''' </summary>
    Public Const DEF_TARGET As Short = TARGET_CYRAVAN_B03R
    Public Const REV_FLG As Boolean = False

    '===================================
    'CommPort Param
    '===================================
    Public Const ParityODD As String = "38400,O,8,1"
    ''' <summary>
    ''' Both strings use the baud,parity,data-bits,stop-bits settings format: 38400 baud, 8 data
    ''' bits and 1 stop bit. They differ only in the parity letter, O for odd and N for none.
    ''' </summary>
    Public Const ParityNONE As String = "38400,N,8,1"
    '===================================
    ' Variable
    '===================================

    'UpdateState
    Public strSelectComPort As String = ""
    ''' <summary>
    ''' This starts as the text "Nothing", not the VB Nothing value, so String.IsNullOrEmpty or an
    ''' Is Nothing test will not see it as unset.
    ''' </summary>
    Public strSelectDestination As String = "Nothing"
    Public Const MAX_PORT_OPEN As Short = 10   'COMポートオープン試行回数

    Public Const MAX_SEND_RETRY As Short = 10   '送信時リトライ回数

    ''' <summary>
    ''' ReadRequestByteCount and ByteCount are module-level, so any code may change them, and
    ''' nothing here resets them between operations.
    ''' </summary>
    Public ReadRequestByteCount As Integer

    Public ByteCount As Integer
    '===========================================================================
    ' Message
    '===========================================================================
    Public Const MSG_UNABLECONNECT As Short = 1
    ''' <summary>
    ''' Every message code in this section is distinct. Gaps such as 2, 4–8 and 10 have no name
    ''' here.
    ''' </summary>
    Public Const MSG_COMPLETE As Short = 3
    Public Const MSG_DESTINATION_ERROR As Short = 9
    Public Const MSG_VERSION As Short = 11
    Public Const MSG_ABLECONNECT As Short = 12
    Public Const MSG_REWRITE_START As Short = 13
    Public Const MSG_REWRITE_COMPLETE As Short = 14

    Public Const MSG_ERR_COMPORT_OPEN As Short = 20
    Public Const MSG_ERR_CH_DEST As Short = 21
    Public Const MSG_ERR_CH_READ As Short = 22
    Public Const MSG_ERR_CH_WRITE As Short = 23

    Public Const MSG_ERR_FPGA_READ As Short = 24
    Public Const MSG_ERR_FPGA_ERASE As Short = 25
    Public Const MSG_ERR_FPGA_WRITE As Short = 26
    Public Const MSG_ERR_FPGA_READ_FLASHTYPE As Short = 27

    Public Const MSG_ERR_RM_READ As Short = 28
    Public Const MSG_ERR_RM_ERASE As Short = 29
    Public Const MSG_ERR_RM_WRITE As Short = 30
    Public Const MSG_ERR_RM_READ_FLASHTYPE As Short = 31

    Public Const MSG_ERR_CPU_READ As Short = 32
    Public Const MSG_ERR_CPU_VERIFY As Short = 33
    Public Const MSG_ERR_CPU_WRITE As Short = 34
    Public Const MSG_ERR_CPU_BOOT1 As Short = 35
    Public Const MSG_ERR_CPU_BOOT2 As Short = 36
    Public Const MSG_ERR_CPU_READ_FLASH As Short = 37
    Public Const MSG_ERR_RESOURCE_READ As Short = 38
    Public Const MSG_ERR_CPU_ERASE As Short = 39

    ''' <summary>
    ''' Codes from 100 upward sit apart from the per-step failure codes 20–39, so the two ranges can
    ''' be told apart by value alone.
    ''' </summary>
    Public Const MSG_ERR_CONNECT As Short = 100
    Public Const MSG_ERR_DESTINATION As Short = 101
    Public Const MSG_ERR_UPDATE As Short = 102
    Public Const MSG_VERSION_DETAIL As Short = 103

    Public Const MSG_ERR_OLD_CYRAVAN_B01 As Short = 104
    Public Const MSG_ERR_OLD_CYRAVAN_P01 As Short = 105

    ''' <summary>
    ''' In this group each value is the matching TARGET_ number plus 109, e.g. CYRAVAN_B01 gives 1 + 109
    ''' = 110. The next group uses plus 111, e.g. CYRAVAN_B01N gives 9 + 111 = 120.
    ''' </summary>
    Public Const MSG_COMPLETE_CYRAVAN_B01 As Short = 110
    Public Const MSG_COMPLETE_DWR_S01D As Short = 111
    Public Const MSG_COMPLETE_CYRAVAN_P01 As Short = 112
    Public Const MSG_COMPLETE_DWM_01 As Short = 113
    Public Const MSG_COMPLETE_CYRAVAN_B01_E As Short = 114
    Public Const MSG_COMPLETE_CYRAVAN_P01_E As Short = 115

    Public Const MSG_COMPLETE_CYRAVAN_B01N As Short = 120
    Public Const MSG_COMPLETE_DWM_02N As Short = 121
    Public Const MSG_COMPLETE_DWR_S02DN As Short = 122
    Public Const MSG_COMPLETE_DWR_P01DN As Short = 123
    Public Const MSG_COMPLETE_DWM_03N As Short = 124
    Public Const MSG_COMPLETE_CYRAVAN_B03R As Short = 125

    'コマンド記述
    Public Const CHANNEL_PLAN As Short = 4
    ''' <summary>
    ''' These Short command selectors (4, 5, 6, 8, 9) are separate from the Byte CMD_ codes further
    ''' down, and 7 has no name in this group.
    ''' </summary>
    Public Const CHANNEL_PLAN_RX1 As Short = 5
    Public Const CHANNEL_PLAN_RX2 As Short = 6
    Public Const ENTER_BOOT_LOADER As Short = 8
    Public Const ENTER_APPLY As Short = 9

    '===========================================================================
    ' Target
    '===========================================================================
    Public Const TARGET_CYRAVAN_B01 As Short = 1
    ''' <summary>
    ''' Target numbers run 1–14 with no repeats. Targets 7 and 8 have no STR_, VERSION_, PATH_ or
    ''' MSG_COMPLETE_ companion in this module.
    ''' </summary>
    Public Const TARGET_DWR_S01D As Short = 2
    Public Const TARGET_CYRAVAN_P01 As Short = 3
    Public Const TARGET_DWM_01 As Short = 4
    Public Const TARGET_CYRAVAN_B01_E As Short = 5
    Public Const TARGET_CYRAVAN_P01_E As Short = 6

    Public Const TARGET_DWR_S02D As Short = 7
    Public Const TARGET_DWM_02 As Short = 8

    Public Const TARGET_CYRAVAN_B01N As Short = 9
    Public Const TARGET_DWM_02N As Short = 10
    Public Const TARGET_DWR_S02DN As Short = 11
    Public Const TARGET_DWR_P01DN As Short = 12
    Public Const TARGET_DWM_03N As Short = 13
    Public Const TARGET_CYRAVAN_B03R As Short = 14

    ''' <summary>
    ''' Each KIND value equals the TARGET value of the same name, so a kind can be compared directly
    ''' with a target. Targets 5 and 6 (the _E names) have no KIND constant.
    ''' </summary>
    Public Const KIND_CYRAVAN_B01 As Short = 1
    Public Const KIND_DWR_S01D As Short = 2
    Public Const KIND_CYRAVAN_P01 As Short = 3
    Public Const KIND_DWM_01 As Short = 4
    Public Const KIND_DWR_S02D As Short = 7
    Public Const KIND_DWM_02 As Short = 8
    Public Const KIND_CYRAVAN_B01N As Short = 9
    Public Const KIND_DWM_02N As Short = 10
    Public Const KIND_DWR_S02DN As Short = 11
    Public Const KIND_DWR_P01DN As Short = 12
    Public Const KIND_DWM_03N As Short = 13
    Public Const KIND_CYRAVAN_B03R As Short = 14

    ''' <summary>
    ''' Display names exist only for targets that also have a KIND; the _E targets and targets 7 and
    ''' 8 have none.
    ''' </summary>
    Public Const STR_CYRAVAN_B01 As String = "CYRAVAN-B01"
    Public Const STR_DWR_S01D As String = "DWR-S01D"
    Public Const STR_CYRAVAN_P01 As String = "CYRAVAN-P01"
    Public Const STR_DWM_01 As String = "DWM-01"
    Public Const STR_CYRAVAN_B01N As String = "CYRAVAN-B01N"
    Public Const STR_DWM_02N As String = "DWM-02N"
    Public Const STR_DWR_S02DN As String = "DWR-S02DN"
    Public Const STR_DWR_P01DN As String = "DWR-P01DN"
    Public Const STR_DWM_03N As String = "DWM-03N"
    Public Const STR_CYRAVAN_B03R As String = "CYRAVAN-B03R"

    ''' <summary>
    ''' Versions are strings with two decimals, e.g. "1.31". Ordinal string comparison matches
    ''' numeric order only while every value keeps one digit before the point.
    ''' </summary>
    Public Const VERSION_CYRAVAN_B01 As String = "1.31"
    Public Const VERSION_DWR_S01D As String = "1.10"
    Public Const VERSION_CYRAVAN_P01 As String = "1.21"
    Public Const VERSION_DWM_01 As String = "1.11"
    Public Const VERSION_CYRAVAN_B01_E As String = "2.22"
    Public Const VERSION_CYRAVAN_P01_E As String = "2.11"
    Public Const VERSION_CYRAVAN_B01N As String = "1.01"
    Public Const VERSION_DWM_02N As String = "1.04"
    Public Const VERSION_DWR_S02DN As String = "1.01"
    Public Const VERSION_DWR_P01DN As String = "1.02"
    Public Const VERSION_DWM_03N As String = "1.10"
    Public Const VERSION_CYRAVAN_B03R As String = "1.03"

    ''' <summary>
    ''' This key path is relative and is meant to be opened under the local-machine registry hive,
    ''' where Windows lists enumerated USB devices. It has no trailing backslash, while each model
    ''' segment below starts and ends with one, so concatenating PATH_REG, a segment, an instance
    ''' name and PATH_DEVICE_PARAM yields one well-formed key path.
    ''' </summary>
    Public Const PATH_REG As String = "SYSTEM\CurrentControlSet\Enum\USB"
    ''' <summary>
    ''' Each segment has the Vid_xxxx&amp;Pid_xxxx form of a USB device key name. Targets 7, 8 and
    ''' 14 have no segment here.
    ''' </summary>
    Public Const PATH_CYRAVAN_B01 As String = "\Vid_054c&Pid_0363\"
    Public Const PATH_DWR_S01D As String = "\Vid_054c&Pid_0364\"
    Public Const PATH_CYRAVAN_P01 As String = "\Vid_054c&Pid_03d2\"
    Public Const PATH_DWM_01 As String = "\Vid_054c&Pid_03f5\"
    Public Const PATH_CYRAVAN_B01_E As String = "\Vid_054c&Pid_04c5\"
    Public Const PATH_CYRAVAN_P01_E As String = "\Vid_054c&Pid_04ec\"
    Public Const PATH_CYRAVAN_B01N As String = "\Vid_054c&Pid_097f\"
    Public Const PATH_DWM_02N As String = "\Vid_054c&Pid_0980\"
    Public Const PATH_DWR_S02DN As String = "\Vid_054c&Pid_0a98\"
    Public Const PATH_DWR_P01DN As String = "\Vid_054c&Pid_0a99\"
    Public Const PATH_DWM_03N As String = "\Vid_054c&Pid_0a9a\"

    ''' <summary>
    ''' The leading backslash lets this append straight onto an instance key, which carries no
    ''' trailing separator.
    ''' </summary>
    Public Const PATH_DEVICE_PARAM As String = "\Device Parameters"

    ''' <summary>
    ''' These are registry value names, not keys. PortName under a serial device's Device Parameters
    ''' key holds its COM port name, such as COM3.
    ''' </summary>
    Public Const STR_DEVICE_DESC As String = "DeviceDesc"
    Public Const STR_PORTNAME As String = "PortName"

    Public Const STR_DEVICE_DESCRIPTOR_TX As String = "Sony Digital Wireless Transmitter"
    Public Const STR_DEVICE_DESCRIPTOR_RX As String = "Sony Digital Wireless Receiver"
    Public Const STR_DEVICE_DESCRIPTOR_MIC As String = "Sony Digital Wireless Microphone"

    '===========================================================================
    ' Type of Chanel
    '===========================================================================
    Public Const TYPE_CH_PLAN_CE3338 As Short = 10   'CYRAVAN-B01(2.22), CYRAVAN-P01(2.11)
    ''' <summary>
    ''' Channel-plan type numbers run 10–19 and 22–30, leaving 20 and 21 unused. Most have an STR_
    ''' label equal to their name suffix (CE3338 gives "CE3338"), while the Japanese ones use
    ''' display text, e.g. TYPE_CH_PLAN_J_WL gives "WL(TV13-24)".
    ''' </summary>
    Public Const TYPE_CH_PLAN_CE4248 As Short = 11
    Public Const TYPE_CH_PLAN_CE5157 As Short = 12
    Public Const TYPE_CH_PLAN_CE6267 As Short = 13
    Public Const TYPE_CH_PLAN_U1424 As Short = 14
    Public Const TYPE_CH_PLAN_U3040 As Short = 15
    Public Const TYPE_CH_PLAN_U4250 As Short = 16
    Public Const TYPE_CH_PLAN_JB As Short = 17   'CYRAVAN-B01(1.31), DWR-S01D(1.10), CYRAVAN-P01(1.21), DWM-01(1.11)
    Public Const TYPE_CH_PLAN_J1234B As Short = 18
    Public Const TYPE_CH_PLAN_CN2935 As Short = 19   'China 29.35以下

    Public Const TYPE_CH_PLAN_J_WL As Short = 22  'JPN WL(TV13-24)
    Public Const TYPE_CH_PLAN_J_WM As Short = 23  'JPN WM(TV29-40)
    Public Const TYPE_CH_PLAN_J_WH As Short = 24  'JPN WH(TV41-53)
    Public Const TYPE_CH_PLAN_J_1_2G As Short = 25  'JPN 1.2G

    Public Const TYPE_CH_PLAN_J_WL_J1329 As Short = 26  'JPN WL(TV13-29) =L
    Public Const TYPE_CH_PLAN_J_WM_WH_J2953 As Short = 27 'JPN WM-WH(TV29-53) =MH

    Public Const TYPE_CH_PLAN_U1438 As Short = 28
    Public Const TYPE_CH_PLAN_CE2138 As Short = 29
    Public Const TYPE_CH_PLAN_CE3351 As Short = 30

    ''' <summary>
    ''' These component selectors are Integer (0, 1, 2), unlike the Short-typed target and message
    ''' codes.
    ''' </summary>
    Public Const TYPE_MAIN_CPU As Integer = 0
    Public Const TYPE_RM_CPU As Integer = 1
    Public Const TYPE_FPGA As Integer = 2

    'Firmware images, embedded resources
    Public Const RES_MAIN_CPU As String = "MainCPU.bin"
    ''' <summary>
    ''' Resource names are looked up by exact text, so renaming an embedded file requires changing
    ''' the matching constant.
    ''' </summary>
    Public Const RES_FPGA As String = "FPGA.bin"
    Public Const RES_RM_CPU As String = "RmCPU.bin"

    Public Const STR_CE3338 As String = "CE3338"
    Public Const STR_CE4248 As String = "CE4248"
    Public Const STR_CE5157 As String = "CE5157"
    Public Const STR_CE6267 As String = "CE6267"
    Public Const STR_U3040 As String = "U3040"
    Public Const STR_U4250 As String = "U4250"
    Public Const STR_U1424 As String = "U1424"
    Public Const STR_JB As String = "JB"
    Public Const STR_J1234B As String = "J1234B"
    Public Const STR_CN2935 As String = "CN2935"

    Public Const STR_J_WL As String = "WL(TV13-24)"
    Public Const STR_J_WM As String = "WM(TV29-40)"
    Public Const STR_J_WH As String = "WH(TV41-53)"
    Public Const STR_J_1_2G As String = "1.2G"

    Public Const STR_J_WL_J1329 As String = "L(TV13-29)"
    Public Const STR_J_WM_WH_J2953 As String = "MH(TV29-53)"

    Public Const STR_U1438 As String = "U1438"
    Public Const STR_CE2138 As String = "CE2138"
    Public Const STR_CE3351 As String = "CE3351"

    '===========================================================================
    ' Write Param
    '    size is bytes
    '===========================================================================

    Public Const CH_PLAN_CE21 As Short = &H31
    ''' <summary>
    ''' Every CH_PLAN_ value is distinct and fits in one byte, the largest being &amp;H83 = 131.
    ''' CByte on any of them therefore cannot overflow, even though they are typed Short.
    ''' </summary>
    Public Const CH_PLAN_CE24 As Short = &H32
    Public Const CH_PLAN_CE27 As Short = &H33
    Public Const CH_PLAN_CE33 As Short = &H29
    Public Const CH_PLAN_CE36 As Short = &H2A
    Public Const CH_PLAN_CE38 As Short = &H2B
    Public Const CH_PLAN_CE42 As Short = &H25
    Public Const CH_PLAN_CE45 As Short = &H26
    Public Const CH_PLAN_CE48 As Short = &H27
    Public Const CH_PLAN_CE51 As Short = &H2D
    Public Const CH_PLAN_CE54 As Short = &H2E
    Public Const CH_PLAN_CE57 As Short = &H2F
    Public Const CH_PLAN_CE62 As Short = &H21
    Public Const CH_PLAN_CE67 As Short = &H23
    Public Const CH_PLAN_U1416 As Short = &H19
    Public Const CH_PLAN_U1820 As Short = &H1A
    Public Const CH_PLAN_U2224 As Short = &H1B
    Public Const CH_PLAN_U3032 As Short = &H11
    Public Const CH_PLAN_U3436 As Short = &H12
    Public Const CH_PLAN_U3840 As Short = &H13
    Public Const CH_PLAN_U4244 As Short = &H14
    Public Const CH_PLAN_U4648 As Short = &H15
    Public Const CH_PLAN_U5052 As Short = &H16
    Public Const CH_PLAN_J1 As Short = &H41
    Public Const CH_PLAN_J2 As Short = &H42
    Public Const CH_PLAN_J3 As Short = &H44
    Public Const CH_PLAN_J4 As Short = &H48
    Public Const CH_PLAN_JB As Short = &H3
    Public Const CH_PLAN_CN29 As Short = &H81  'China 29.35以下
    Public Const CH_PLAN_CN32 As Short = &H82  'China 32.75以下
    Public Const CH_PLAN_CN35 As Short = &H83  'China 36以下


    ''' <summary>
    ''' The Japanese TV-band codes run &amp;H61 to &amp;H72, skipping &amp;H64.
    ''' </summary>
    Public Const CH_PLAN_J1316 As Short = &H61  'JPN TV13
    Public Const CH_PLAN_J1720 As Short = &H62  'JPN TV17
    Public Const CH_PLAN_J2124 As Short = &H63  'JPN TV21--24
    Public Const CH_PLAN_J1324 As Short = &H65  'JPN WL(TV13-24)
    Public Const CH_PLAN_J2932 As Short = &H66  'JPN TV29
    Public Const CH_PLAN_J3336 As Short = &H67  'JPN TV33
    Public Const CH_PLAN_J3740 As Short = &H68  'JPN TV37-45
    Public Const CH_PLAN_J2940 As Short = &H69  'JPN WM(TV29-40)
    Public Const CH_PLAN_J4144 As Short = &H6A  'JPN TV41--44
    Public Const CH_PLAN_J4548 As Short = &H6B  'JPN TV45--48
    Public Const CH_PLAN_J4952 As Short = &H6C  'JPN TV49--52
    Public Const CH_PLAN_J53 As Short = &H6D  'JPN TV53
    Public Const CH_PLAN_J4153 As Short = &H6E  'JPN WH(TV41-53)

    Public Const CH_PLAN_J1_2L As Short = &H6F  'JPN 1.2G TV80L
    Public Const CH_PLAN_J1_2M As Short = &H70  'JPN 1.2G TV80M
    Public Const CH_PLAN_J1_2H As Short = &H71  'JPN 1.2G TV80H
    Public Const CH_PLAN_J1_2G As Short = &H72  'JPN 1.2G

    Public Const STYLE_BLOCKS As Integer = 1
    Public Const STYLE_CONTINUOUTS As Integer = 2
    Public Const STYLE_MARQUEE As Integer = 3

    ''' <summary>
    ''' &amp;H200 is 512 decimal.
    ''' </summary>
    Public Const EEP_CH_PLAN_ADR As Integer = &H200
    ''' <summary>
    ''' These protocol command codes are Byte, unlike most other constants, and all are distinct: 7,
    ''' 8, 9, 29 (&amp;H1D), 10 (&amp;HA) and 11 (&amp;HB).
    ''' </summary>
    Public Const CMD_READ_MAIN_EEPROM_PAGE As Byte = &H7
    Public Const CMD_WRITE_MAIN_EEPROM_PAGE As Byte = &H8
    Public Const CMD_TX_READ_EEPROM_PAGE As Byte = &H9
    Public Const CMD_RX1_READ_EEPROM_PAGE As Byte = &H1D
    Public Const CMD_WRITE_FLASH_PAGE As Byte = &HA
    Public Const CMD_READ_FLASH_PAGE As Byte = &HB

    ''' <summary>
    ''' MAIN_CPU_PAGE_SIZE also fixes the length of stData.data, so changing it resizes every flash
    ''' page buffer.
    ''' </summary>
    Public Const MAIN_CPU_APL_SIZE_MAX As Integer = 480
    Public Const MAIN_CPU_PAGE_SIZE As Integer = 256

    Public Const RCV_ACK As Short = 0                '応答:ACKコード
    Public Const RCV_FAIL As Short = 1               '応答:不正コード
    ''' <summary>
    ''' &amp;H6 and &amp;HD are the ASCII ACK and carriage-return control codes.
    ''' </summary>
    Public Const CODE_ACK As Byte = &H6
    Public Const CODE_CR As Byte = &HD
    ''' <summary>
    ''' ComStatus is one global shared by all callers, so two overlapping transfers would overwrite
    ''' each other's state. The Sts_ codes below share its Short type.
    ''' </summary>
    Public ComStatus As Short
    Public Const Sts_Send As Short = 0               '送信状態
    Public Const Sts_Wait As Short = 1               '送受信状態
    Public Const Sts_RcvCR As Short = 2              '全応答:受信完了状態()
    Public Const Sts_ACK As Short = 3                'コード:ACK状態
    Public Const Sts_NAK As Short = 4                'コード:全NAK状態
    Public Const Sts_TimeOut As Short = 5            'タイムアウト

    ''' <summary>
    ''' Each EEPROM limit is one less than a power of two (4096, 8192, 16384), so it works as the
    ''' inclusive upper bound of a zero-based range. For example, 0 to 4095 covers 4096 bytes.
    ''' </summary>
    Public Const MAX_V1_TX_EEPROM_SIZE As Integer = 4095
    Public Const MAX_V2_TX_EEPROM_SIZE As Integer = 8191
    Public Const MAX_V4_TX_EEPROM_SIZE As Integer = 16383

    Public Const MAX_MAIN_EEPROM_PAGE As Integer = 8
    ''' <summary>
    ''' MAX_TX_EEPROM_PAGE also fixes the length of stEepromData.data.
    ''' </summary>
    Public Const MAX_TX_EEPROM_PAGE As Integer = 32
    ''' <summary>
    ''' Target, TargetType and TmpTarget are Short, matching the TARGET_ and KIND_ constants they
    ''' are compared against.
    ''' </summary>
    Public Target As Short
    Public TargetType As Short
    Public TmpTarget As Short


    ''' <summary>
    ''' VB array bounds are inclusive upper indexes, so RxBuffer has 301 elements, 0 through 300.
    ''' Any index kept in RxReceivedIndex must stay at or below 300.
    ''' </summary>
    Public RxBuffer(300) As Byte
    Public RxReceivedIndex As Integer
    ''' <summary>
    ''' A page buffer pairing a start address with MAIN_CPU_PAGE_SIZE values. Its data uses Short
    ''' rather than Byte, so it can hold values outside 0–255.
    ''' </summary>
    Structure stData
        Dim PageStartAddress As Integer
        ''' <summary>
        ''' VBFixedArray(255) declares 256 elements for VB file I/O and marshaling, but it allocates
        ''' nothing. data stays Nothing until Initialize runs.
        ''' </summary>
        <VBFixedArray(MAIN_CPU_PAGE_SIZE - 1)> Dim data() As Short
        ''' <summary>
        ''' Must run on each structure instance before data is indexed; a new stData, including each
        ''' element of a freshly sized array, has data = Nothing.
        ''' </summary>
        Public Sub Initialize()
            ReDim data(MAIN_CPU_PAGE_SIZE - 1)
        End Sub
    End Structure
    Structure stEepromData
        Dim PageStartAddress As Integer
        <VBFixedArray(MAX_TX_EEPROM_PAGE - 1)> Dim data() As Short
        ''' <summary>
        ''' The same rule applies here: without this call, data is Nothing and indexing it throws
        ''' NullReferenceException.
        ''' </summary>
        Public Sub Initialize()
            ReDim data(MAX_TX_EEPROM_PAGE - 1)
        End Sub
    End Structure
    ''' <summary>
    ''' These arrays are Nothing until ReDim sizes them. After ReDim, Initialize must still be
    ''' called on every element before its data array is used.
    ''' </summary>
    Public FlashRom() As stData
    Public ReadFlashRom() As stData
    Public Eeprom() As stEepromData
End Module
