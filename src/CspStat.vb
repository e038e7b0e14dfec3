' Declares the entry points of a native printer status and control library, keeps the module-wide
' port selection state, and defines the model, status and error codes used to read the library's
' replies. GetPrinterList asks the library for its port table and copies two bytes per port into
' PnumArray. It keeps only ports whose type byte is DS620_DEF in PrinterList and labels each one
' through GetPrinterName, which reads that PnumArray row and the port's firmware text. SetPrinter
' runs the scan and sets Printeridx, or shows frmPortSetting when several ports match. The
' remaining functions wrap the IntPtr-taking entry points: each turns a string (as UTF-8) or a
' byte array into a pinned buffer, passes its address with the caller's length, and releases the
' pin when the call returns.
Imports System.Text

Module CspStat
    ''' <summary>
    ''' Pairs display text with an integer value. ToString returns only Text, so a list control that
    ''' shows items through ToString displays the text while Number stays available as the item's
    ''' value.
    ''' </summary>
    Structure ComboItem
        Dim Text As String
        Dim Number As Integer
        Overrides Function ToString() As String
            Return Text
        End Function
        'コンストラクタ '引数にTextとNumberを指定するようにします
        Public Sub New(ByVal S As String, ByVal I As Integer)
            Text = S
            Number = I
        End Sub
    End Structure
    ''' <summary>
    ''' One accepted printer from GetPrinterList. Name is the label built by GetPrinterName, and
    ''' Number is the port's index in the library's table, the same index GetPrinterName passes as
    ''' lPortNum.
    ''' </summary>
    Structure PRINTER_ITEM
        Dim Name As String
        Dim Number As Integer
    End Structure
#Region "Dll import"
    'ネット桁数
    Public PrinterNum_DS As Integer
    Public PrinterIndex As Integer
    ''' <summary>
    ''' Port table filled from the library's buffer. Row i holds port i: column 0 is its type byte,
    ''' matched against the *_DEF codes, and column 1 is a second byte that GetPrinterName prints as
    ''' a numeric suffix. The bounds 10 and 1 give 11 rows of 2 bytes, and each scan rewrites only
    ''' rows below PrinterNum.
    ''' </summary>
    Public PnumArray(10, 1) As Byte
    Public PrinterName(128) As String
    ''' <summary>
    ''' Accepted printers are packed from slot 0 upward, and PrinterNum_DS counts the filled slots.
    ''' Slot and port index therefore differ whenever a rejected port comes first: if ports 0 and 2
    ''' match, they land in slots 0 and 1 with Number 0 and 2.
    ''' </summary>
    Public PrinterList(10) As PRINTER_ITEM
    Public Const PRN_NUM_MAX As Long = 128
    ''' <summary>
    ''' Count of ports from the last GetPrinterPortNum call, covering ports of every type. It bounds
    ''' the copy loop in GetPrinterList.
    ''' </summary>
    Public PrinterNum As Short
    ''' <summary>
    ''' Port index chosen by SetPrinter. It holds the single match's Number, or -1 when no port
    ''' matched.
    ''' </summary>
    Public Printeridx As Short

    ''' <summary>
    ''' portArray is the address of a pinned byte buffer, passed whole as IntPtr, and Size is its
    ''' length in bytes. The return value is the number of ports.
    ''' </summary>
    Declare Function GetPrinterPortNum Lib "CspStat64.dll" Alias "GetPrinterPortNum" (ByVal portArray As IntPtr, ByRef Size As Integer) As Integer
    '共通
    Public CvPort As Integer

    '------------------------------------------------------------------------------>
    '2014.06.05     Modify
    'Function      :  Dll Import Declare
    '------------------------------------------------------------------------------>

    Public Declare Function CvGetVersion Lib "CspStat64.dll" (ByVal lPortNum As Integer, ByVal s As String) As Integer

    ''' <summary>
    ''' Functions taking a String s write into a buffer made by the caller. A Declare passes a ByVal
    ''' String as a buffer whose changes return to the caller, so it must be long enough beforehand,
    ''' as GetPrinterName ensures with 255 null characters.
    ''' </summary>
    Public Declare Function CvGetSensorInfo Lib "CspStat64.dll" (ByVal lPortNum As Integer, ByVal s As String) As Integer
    Public Declare Function CvGetMedia Lib "CspStat64.dll" (ByVal lPortNum As Integer, ByVal s As String) As Integer
    Public Declare Function CvGetStatus Lib "CspStat64.dll" (ByVal lPortNum As Integer) As Integer
    Public Declare Function CvGetPQTY Lib "CspStat64.dll" (ByVal lPortNum As Integer) As Integer
    Public Declare Function CvGetCounterL Lib "CspStat64.dll" (ByVal lPortNum As Integer) As Integer
    Public Declare Function CvGetCounterA Lib "CspStat64.dll" (ByVal lPortNum As Integer) As Integer
    Public Declare Function CvGetCounterB Lib "CspStat64.dll" (ByVal lPortNum As Integer) As Integer
    Public Declare Function CvGetMediaCounter Lib "CspStat64.dll" (ByVal lPortNum As Integer) As Integer
    Public Declare Function CvGetMediaColorOffset Lib "CspStat64.dll" (ByVal lPortNum As Integer) As Integer
    Public Declare Function CvGetMediaLotNo Lib "CspStat64.dll" (ByVal lPortNum As Integer, ByVal s As String) As Integer
    ''' <summary>
    ''' Parameters such as lpBuff and lpCmd carry addresses as IntPtr values. The wrapper functions
    ''' below pin the array for the duration of the call and pass its address.
    ''' </summary>
    Public Declare Function CvSetColorDataVersion_ Lib "CspStat64.dll" Alias "CvSetColorDataVersion" (ByVal lPortNum As Integer, ByVal lpBuff As IntPtr, ByVal bLen As Integer) As Integer
    ''' <summary>
    ''' The alias is SetColorDataWrite, the same export that SetColorDataWrite_ binds. The Cv and
    ''' plain color-data write wrappers therefore reach one native function.
    ''' </summary>
    Public Declare Function CvSetColorDataWrite_ Lib "CspStat64.dll" Alias "SetColorDataWrite" (ByVal lPortNum As Integer, ByVal lpBuff As IntPtr, ByVal bLen As Integer) As Integer
    Public Declare Function CvGetColorDataVersion Lib "CspStat64.dll" (ByVal lPortNum As Integer, ByVal s As String) As Integer
    Public Declare Function CvSetColorDataClear Lib "CspStat64.dll" (ByVal lPortNum As Integer) As Integer
    Public Declare Function CvGetColorDataChecksum Lib "CspStat64.dll" (ByVal lPortNum As Integer, ByVal s As String) As Integer
    Public Declare Function CvGetSerialNo Lib "CspStat64.dll" (ByVal lPortNum As Integer, ByVal s As String) As Integer
    Public Declare Function CvGetResolutionH Lib "CspStat64.dll" (ByVal lPortNum As Integer) As Integer
    Public Declare Function CvGetResolutionV Lib "CspStat64.dll" (ByVal lPortNum As Integer) As Integer
    Public Declare Function CvGetFreeBuffer Lib "CspStat64.dll" (ByVal lPortNum As Integer) As Integer
    Public Declare Function CvSetClearCounterA Lib "CspStat64.dll" (ByVal lPortNum As Integer) As Integer
    Public Declare Function CvSetClearCounterB Lib "CspStat64.dll" (ByVal lPortNum As Integer) As Integer
    Public Declare Function CvSetFirmwUpdateMode Lib "CspStat64.dll" (ByVal lPortNum As Integer) As Integer
    ''' <summary>
    ''' Aliased to SetFirmwDataWrite, like SetFirmwDataWrite_, so CvSetFirmwDataWrite and
    ''' SetFirmwDataWrite call the same export.
    ''' </summary>
    Public Declare Function CvSetFirmwDataWrite_ Lib "CspStat64.dll" Alias "SetFirmwDataWrite" (ByVal lPortNum As Integer, ByVal lpBuff As IntPtr, ByVal bLen As Integer) As Integer
    ''' <summary>
    ''' The trailing underscore leaves the plain name CvSetCommand free for the managed wrapper that
    ''' pins the buffer. The Alias keeps the exported name.
    ''' </summary>
    Public Declare Function CvSetCommand_ Lib "CspStat64.dll" Alias "CvSetCommand" (ByVal lPortNum As Integer, ByVal lpCmd As IntPtr, ByVal dwCmdLen As Integer) As Integer
    ''' <summary>
    ''' lpRetBuff is a string buffer the library fills up to dwRetBuffSize characters. lpdwRetLen
    ''' comes back ByRef holding the length the library reports.
    ''' </summary>
    Public Declare Function CvGetCommand_ Lib "CspStat64.dll" Alias "CvGetCommand" (ByVal lPortNum As Integer, ByVal lpCmd As IntPtr, ByVal dwCmdLen As Integer, ByVal lpRetBuff As String, ByVal dwRetBuffSize As Integer, ByRef lpdwRetLen As Integer) As Integer
    ''' <summary>
    ''' Same request shape as CvGetCommand_, but it has no out-parameter for the reply length.
    ''' </summary>
    Public Declare Function CvGetCommandEX_ Lib "CspStat64.dll" Alias "CvGetCommandEX" (ByVal lPortNum As Integer, ByVal lpCmd As IntPtr, ByVal dwCmdLen As Integer, ByVal lpRetBuff As String, ByVal dwRetBuffSize As Integer) As Integer


    ''' <summary>
    ''' This unprefixed set repeats many of the Cv-prefixed calls under other export names and adds
    ''' more. GetPrinterName reads firmware text through GetFirmwVersion from this set, not through
    ''' CvGetVersion.
    ''' </summary>
    Public Declare Function GetFirmwVersion Lib "CspStat64.dll" (ByVal lPortNum As Integer, ByVal s As String) As Integer
    Public Declare Function GetSensorInfo Lib "CspStat64.dll" (ByVal lPortNum As Integer, ByVal s As String) As Integer
    Public Declare Function GetMedia Lib "CspStat64.dll" (ByVal lPortNum As Integer, ByVal s As String) As Integer
    Public Declare Function GetStatus Lib "CspStat64.dll" (ByVal lPortNum As Integer) As Integer
    Public Declare Function GetPQTY Lib "CspStat64.dll" (ByVal lPortNum As Integer) As Integer
    Public Declare Function GetCounterL Lib "CspStat64.dll" (ByVal lPortNum As Integer) As Integer
    Public Declare Function GetCounterA Lib "CspStat64.dll" (ByVal lPortNum As Integer) As Integer
    Public Declare Function GetCounterB Lib "CspStat64.dll" (ByVal lPortNum As Integer) As Integer
    Public Declare Function GetCounterP Lib "CspStat64.dll" (ByVal lPortNum As Integer) As Integer
    Public Declare Function GetCounterMatte Lib "CspStat64.dll" (ByVal lPortNum As Integer) As Integer
    Public Declare Function GetCounterM Lib "CspStat64.dll" (ByVal lPortNum As Integer) As Integer
    Public Declare Function GetMediaCounter Lib "CspStat64.dll" (ByVal lPortNum As Integer) As Integer
    Public Declare Function GetMediaCounter_R Lib "CspStat64.dll" (ByVal lPortNum As Integer) As Integer
    Public Declare Function GetMediaColorOffset Lib "CspStat64.dll" (ByVal lPortNum As Integer) As Integer
    Public Declare Function GetMediaLotNo Lib "CspStat64.dll" (ByVal lPortNum As Integer, ByVal s As String) As Integer
    Public Declare Function GetMediaIdSetInfo Lib "CspStat64.dll" (ByVal lPortNum As Integer) As Integer
    Public Declare Function SetColorDataVersion_ Lib "CspStat64.dll" Alias "SetColorDataVersion" (ByVal lPortNum As Integer, ByVal lpBuff As IntPtr, ByVal bLen As Integer) As Integer
    Public Declare Function SetColorDataWrite_ Lib "CspStat64.dll" Alias "SetColorDataWrite" (ByVal lPortNum As Integer, ByVal lpBuff As IntPtr, ByVal bLen As Integer) As Integer
    Public Declare Function GetColorDataVersion Lib "CspStat64.dll" (ByVal lPortNum As Integer, ByVal s As String) As Integer
    Public Declare Function SetColorDataClear Lib "CspStat64.dll" (ByVal lPortNum As Integer) As Integer
    Public Declare Function GetColorDataChecksum Lib "CspStat64.dll" (ByVal lPortNum As Integer, ByVal s As String) As Integer
    Public Declare Function GetSerialNo Lib "CspStat64.dll" (ByVal lPortNum As Integer, ByVal s As String) As Integer
    Public Declare Function GetResolutionH Lib "CspStat64.dll" (ByVal lPortNum As Integer) As Integer
    Public Declare Function GetResolutionV Lib "CspStat64.dll" (ByVal lPortNum As Integer) As Integer
    Public Declare Function GetFreeBuffer Lib "CspStat64.dll" (ByVal lPortNum As Integer) As Integer
    Public Declare Function SetClearCounterA Lib "CspStat64.dll" (ByVal lPortNum As Integer) As Integer
    Public Declare Function SetClearCounterB Lib "CspStat64.dll" (ByVal lPortNum As Integer) As Integer
    Public Declare Function SetClearCounterM Lib "CspStat64.dll" (ByVal lPortNum As Integer) As Integer
    Public Declare Function SetCounterP Lib "CspStat64.dll" (ByVal lPortNum As Integer, ByVal Counter As Integer) As Integer
    Public Declare Function SetFirmwUpdateMode Lib "CspStat64.dll" (ByVal lPortNum As Integer) As Integer
    Public Declare Function SetFirmwDataWrite_ Lib "CspStat64.dll" Alias "SetFirmwDataWrite" (ByVal lPortNum As Integer, ByVal lpBuff As IntPtr, ByVal bLen As Integer) As Integer
    Public Declare Function SetCutterMode Lib "CspStat64.dll" (ByVal lPortNum As Integer, ByVal d As Integer) As Integer
    Public Declare Function SetRetentionMode Lib "CspStat64.dll" (ByVal lPortNum As Integer, ByVal d As Integer) As Integer
    ''' <summary>
    ''' Takes no port number. GetPrinterList calls it with PRINTER_FILTER_ON once a scan reports at
    ''' least one port, before the ports are unpacked.
    ''' </summary>
    Public Declare Function SetPrinterFilter Lib "CspStat64.dll" (ByVal lFilter As Integer) As Integer
    Public Declare Function SetCommand_ Lib "CspStat64.dll" Alias "SetCommand" (ByVal lPortNum As Integer, ByVal lpCmd As IntPtr, ByVal dwCmdLen As Integer) As Integer
    Public Declare Function GetCommandEX_ Lib "CspStat64.dll" Alias "GetCommandEX" (ByVal lPortNum As Integer, ByVal lpCmd As IntPtr, ByVal dwCmdLen As Integer, ByVal lpRetBuff As String, ByVal dwRetBuffSize As Integer) As Integer
    Public Declare Function SetUSBTimeout Lib "CspStat64.dll" (ByVal lPortNum As Integer, ByVal lTime As Integer) As Integer
    Public Declare Function SetMediaSize Lib "CspStat64.dll" (ByVal lPortNum As Integer, ByVal lMedia As Integer) As Integer
    Public Declare Function SendImageData Lib "CspStat64.dll" (ByVal lPortNum As Integer, ByVal lpBuff As Integer, ByVal lXpos As Integer, ByVal lYpos As Integer, ByVal lWidth As Integer, ByVal lHeight As Integer) As Integer
    Public Declare Function SetResolution Lib "CspStat64.dll" (ByVal lPortNum As Integer, ByVal lResolution As Integer) As Integer
    Public Declare Function SetPQTY Lib "CspStat64.dll" (ByVal lPortNum As Integer, ByVal lPqty As Integer) As Integer

    Public Declare Function PrintImageData Lib "CspStat64.dll" (ByVal lPortNum As Integer) As Integer
    Public Declare Function StartPageLayout Lib "CspStat64.dll" (ByVal lPortNum As Integer) As Integer
    Public Declare Function EndPageLayout Lib "CspStat64.dll" (ByVal lPortNum As Integer) As Integer
    Public Declare Function SetOvercoatFinish Lib "CspStat64.dll" (ByVal lPortNum As Integer, ByVal dwOvCoat As Integer) As Integer
    Public Declare Function SetRetryControl Lib "CspStat64.dll" (ByVal lPortNum As Integer, ByVal dwRetry As Integer) As Integer
    Public Declare Function SetFullCutterSetUp Lib "CspStat64.dll" (ByVal lPortNum As Integer, ByVal lCutSize1 As Integer, ByVal lCutSize2 As Integer, ByVal lCutSize3 As Integer, ByVal lCutSize4 As Integer) As Integer

    Public Declare Function GetDunitStatus Lib "CspStat64.dll" (ByVal lPortNum As Integer) As Integer
    Public Declare Function GetCutPaper Lib "CspStat64.dll" (ByVal lPortNum As Integer, ByVal s As String) As Integer
    Public Declare Function GetCounterDuplex Lib "CspStat64.dll" (ByVal lPortNum As Integer) As Integer
    Public Declare Function SetCancelDuplexPrint Lib "CspStat64.dll" (ByVal lPortNum As Integer) As Integer

    Public Declare Function GetVersionDuplex Lib "CspStat64.dll" (ByVal lPortNum As Integer, ByVal s As String) As Integer
    Public Declare Function GetHeadRank Lib "CspStat64.dll" (ByVal lPortNum As Integer) As Integer
    Public Declare Function GetMediaCounterH Lib "CspStat64.dll" (ByVal lPortNum As Integer) As Integer
    Public Declare Function GetColorDataVersionRes Lib "CspStat64.dll" (ByVal lPortNum As Integer, ByVal s As String, ByVal lType As Integer) As Integer
    Public Declare Function GetColorDataChecksumRes Lib "CspStat64.dll" (ByVal lPortNum As Integer, ByVal s As String, ByVal lType As Integer) As Integer
    Public Declare Function GetRfidMediaClass Lib "CspStat64.dll" (ByVal lPortNum As Integer, ByVal s As String) As Integer
    Public Declare Function GetRfidReserveData Lib "CspStat64.dll" (ByVal lPortNum As Integer, ByVal s As String, ByVal dwPage As Integer) As Integer
    Public Declare Function GetInitialMediaCount Lib "CspStat64.dll" (ByVal lPortNum As Integer) As Integer
    Public Declare Function SetStandbyTime Lib "CspStat64.dll" (ByVal lPortNum As Integer, ByVal lTime As Integer) As Integer
    Public Declare Function GetStandbyTime Lib "CspStat64.dll" (ByVal lPortNum As Integer) As Integer
    Public Declare Function SetEndKeepMode Lib "CspStat64.dll" (ByVal lPortNum As Integer, ByVal lMode As Integer) As Integer
    Public Declare Function GetEndKeepMode Lib "CspStat64.dll" (ByVal lPortNum As Integer) As Integer
    Public Declare Function SetUSBSerialEnable Lib "CspStat64.dll" (ByVal lPortNum As Integer, ByVal lTime As Integer) As Integer
    Public Declare Function GetUSBSerialEnable Lib "CspStat64.dll" (ByVal lPortNum As Integer) As Integer

    Public Declare Function GetDunitUpdateStatus Lib "CspStat64.dll" (ByVal lPortNum As Integer, ByVal s As String) As Integer
    Public Declare Function SetDunitFirmwUpdateMode Lib "CspStat64.dll" (ByVal lPortNum As Integer, ByVal bBaudRate As Integer) As Integer
    Public Declare Function SetDunitFirmwDataWrite_ Lib "CspStat64.dll" Alias "SetDunitFirmwDataWrite" (ByVal lPortNum As Integer, ByVal lpBuff As IntPtr, ByVal bLen As Integer) As Integer
    '20140214 RetunMODE Add
    Public Declare Function SetRewindMode Lib "CspStat64.dll" (ByVal lPortNum As Integer, ByVal lMode As Integer) As Boolean
    Public Declare Function GetRewindMode Lib "CspStat64.dll" (ByVal lPortNum As Integer) As Integer

    '20190412 add
    Declare Function GetMiniLabTowerStatus Lib "CspStat64.dll" (ByVal lPortNum As Integer) As Integer
    Declare Function SetMiniLabGroupNoIni Lib "CspStat64.dll" (ByVal lPortNum As Integer, ByVal lGrNo As Integer, ByVal lSrNo As Integer, ByVal lOption As Integer) As Integer
    Declare Function SetMiniLabGroupNo Lib "CspStat64.dll" (ByVal lPortNum As Integer, ByVal lGrNo As Integer) As Integer
    Declare Function SetMiniLabSerialNo Lib "CspStat64.dll" (ByVal lPortNum As Integer, ByVal lSrNo As Integer, ByVal lFinal As Integer) As Integer
    ''' <summary>
    ''' The text goes through the Declare's default string marshalling, with its length passed
    ''' separately. This differs from SetCommand, which encodes to UTF-8 bytes first.
    ''' </summary>
    Declare Function SetMiniLabBackprintData Lib "CspStat64.dll" (ByVal lPortNum As Integer, ByVal lpText As String, ByVal lTextLen As Integer) As Integer
    Declare Function StopPrint Lib "CspStat64.dll" (ByVal lPortNum As Integer) As Integer
    Declare Function SetMiniLabOutputDest Lib "CspStat64.dll" (ByVal lPortNum As Integer, ByVal lDest As Integer) As Integer
    Declare Function SetMiniLabSrtSensor Lib "CspStat64.dll" (ByVal lPortNum As Integer, ByVal lSense As Integer) As Integer
    Declare Function GetMiniLabSrtSensor Lib "CspStat64.dll" (ByVal lPortNum As Integer) As Integer
    Declare Function GetMiniLabGroupNo Lib "CspStat64.dll" (ByVal lPortNum As Integer) As Integer
    Declare Function GetMiniLabSerialNo Lib "CspStat64.dll" (ByVal lPortNum As Integer) As Integer
    Declare Function GetMiniLabPrinterAdd Lib "CspStat64.dll" (ByVal lPortNum As Integer) As Integer

#End Region
#Region "CspStat Constants"
    ' statusRet.dword information
    Public Const CV_DEF As Short = 1
    ''' <summary>
    ''' These codes, with CV_DEF above, are the type bytes GetPrinterName compares with PnumArray(n,
    ''' 0). Any byte not listed in this block falls to Case Else and produces an empty label.
    ''' </summary>
    Public Const CW_DEF As Short = 2
    Public Const CX_DEF As Short = 3
    Public Const CXW_DEF As Short = 4
    Public Const CY_DEF As Short = 5
    Public Const CW2_DEF As Short = 6
    Public Const DSRX1TC_DEF As Short = 7
    Public Const DS80DUP_DEF As Short = 8

    ''' <summary>
    ''' For this code GetPrinterName returns TOWER_NAME alone, without a numeric suffix.
    ''' </summary>
    Public Const TOWR_DEF As Short = 10
    ''' <summary>
    ''' GetPrinterList adds only ports with this type byte to PrinterList.
    ''' </summary>
    Public Const DS620_DEF As Short = 20
    Public Const DS620H_DEF As Short = 21
    Public Const DS621_DEF As Short = 23
    Public Const DS820_DEF As Short = 30

    Public Const DIRS1_DEF As Short = 91

    ''' <summary>
    ''' Label prefixes. GetPrinterName appends the suffix byte from PnumArray(n, 1) formatted as
    ''' "00", so suffix 2 turns CX_NAME into "CX-02". CV_NAME and CW_NAME have no hyphen, giving
    ''' "CV02".
    ''' </summary>
    Public Const CV_NAME As String = "CV"
    Public Const CW_NAME As String = "CW"
    Public Const CX_NAME As String = "CX-"
    Public Const CXW_NAME As String = "CXW-"
    Public Const CY_NAME As String = "CY-"
    Public Const CW2_NAME As String = "CW2-"
    Public Const DPTC10_NAME As String = "DPTC10-"
    Public Const DS80DUP_NAME As String = "DS80Dup-"

    ' 2013/03/04 modify Start
    Public Const DS40_NAME As String = "DS40-"
    Public Const CXM_NAME As String = "CXM-"
    ' 2013/03/04 modify End
    Public Const DS40M_NAME As String = "DS40T-"

    Public Const DS80_NAME As String = "DS80-"
    Public Const CXWM_NAME As String = "CXWM-"
    Public Const DS80M_NAME As String = "DS80T-"

    Public Const DSRX1_NAME As String = "DSRX1-"
    Public Const DSRX1CN_NAME As String = "DSRX1CN-"

    Public Const DS620_NAME As String = "DS620-"
    Public Const DS620H_NAME As String = "DS620H-"
    Public Const DS621_NAME As String = "DS621-"
    Public Const DS820_NAME As String = "DS820-"

    Public Const DIRS1_NAME As String = "DIRS1-"

    Public Const TOWER_NAME As String = "TOWER_CTRL-"
    ' 2013/04/15 add End

    Public Const GROUP_USUALLY As Integer = &H10000
    ''' <summary>
    ''' Each group constant here, with GROUP_USUALLY above, is a single bit from &amp;H10000 to
    ''' &amp;H200000. A status word's category can therefore be tested with And against the group
    ''' bit.
    ''' </summary>
    Public Const GROUP_SETTING As Integer = &H20000
    Public Const GROUP_HARDWARE As Integer = &H40000
    Public Const GROUP_SYSTEM As Integer = &H80000
    Public Const GROUP_FLSHPROG As Integer = &H100000
    Public Const GROUP_DUNIT As Integer = &H200000
    ''' <summary>
    ''' As an Integer literal &amp;H80000000 is -2147483648, the sign bit. Any value carrying it
    ''' compares below zero, so it can be tested with And or with &lt; 0.
    ''' </summary>
    Public Const STATUS_ERROR As Integer = &H80000000

    '--> 2007.05.31
    ' 2007.07.05 メディアが2インチシートの時剪断不良発生
    Public Const CUTTER_MODE_STANDARD As Short = 0
    Public Const CUTTER_MODE_NONSCRAP As Short = 1
    Public Const CUTTER_MODE_2INCHCUT As Short = 120

    Public Const RETENTION_MODE_OFF As Short = 0
    Public Const RETENTION_MODE_ON As Short = 1

    ''' <summary>
    ''' Arguments for SetPrinterFilter. GetPrinterList passes PRINTER_FILTER_ON.
    ''' </summary>
    Public Const PRINTER_FILTER_OFF As Short = 0
    Public Const PRINTER_FILTER_ON As Short = 1
    '<--

#End Region

#Region "CV Common"

    ''' <summary>
    ''' These repeat the GROUP_* bits with the same values, so either set masks the same status
    ''' word.
    ''' </summary>
    Public Const CVG_USUALLY As Integer = &H10000
    Public Const CVG_SETTING As Integer = &H20000
    Public Const CVG_HARDWARE As Integer = &H40000
    Public Const CVG_SYSTEM As Integer = &H80000
    Public Const CVG_FLSHPROG As Integer = &H100000

    ''' <summary>
    ''' Same value as STATUS_ERROR: the sign bit, negative when held in an Integer.
    ''' </summary>
    Public Const CVSTATUS_ERROR As Integer = &H80000000

#Region "CV STATUS VALUE--------------------------------------------------------------------------------------"
    ''' <summary>
    ''' Each CVS_ value is its group bit plus one flag bit, e.g. CVS_USUALLY_PAPER_END = &amp;H10000
    ''' + 8 = &amp;H10008. Testing the low bits with And finds a flag even when others are set.
    ''' Comparing with = matches only a word holding exactly that group bit and that one flag.
    ''' </summary>
    Public Const CVS_USUALLY_IDLE As Integer = (CVG_USUALLY + 1)
    Public Const CVS_USUALLY_PRINTING As Integer = (CVG_USUALLY + 2)
    Public Const CVS_USUALLY_STANDSTILL As Integer = (CVG_USUALLY + 4)
    Public Const CVS_USUALLY_PAPER_END As Integer = (CVG_USUALLY + 8)
    Public Const CVS_USUALLY_RIBBON_END As Integer = (CVG_USUALLY + 16)
    Public Const CVS_USUALLY_COOLING As Integer = (CVG_USUALLY + 32)
    Public Const CVS_USUALLY_MOTCOOLING As Integer = (CVG_USUALLY + 64)
    Public Const CVS_USUALLY_STANDBY_MODE As Integer = (CVG_USUALLY + 128)

    ''' <summary>
    ''' Setting-group values on &amp;H20000, e.g. CVS_SETTING_COVER_OPEN = &amp;H20001 and
    ''' CVS_SETTING_SCRAP_ERR = &amp;H20020.
    ''' </summary>
    Public Const CVS_SETTING_COVER_OPEN As Integer = (CVG_SETTING + 1)
    Public Const CVS_SETTING_PAPER_JAM As Integer = (CVG_SETTING + 2)
    Public Const CVS_SETTING_RIBBON_ERR As Integer = (CVG_SETTING + 4)
    Public Const CVS_SETTING_PAPER_ERR As Integer = (CVG_SETTING + 8)
    Public Const CVS_SETTING_DATA_ERR As Integer = (CVG_SETTING + 16)
    Public Const CVS_SETTING_SCRAP_ERR As Integer = (CVG_SETTING + 32)

    ''' <summary>
    ''' ERR01 through ERR10 occupy bits 0 to 9 above CVG_HARDWARE, from +1 up to +512 (&amp;H40200).
    ''' </summary>
    Public Const CVS_HARDWARE_ERR01 As Integer = (CVG_HARDWARE + 1)
    Public Const CVS_HARDWARE_ERR02 As Integer = (CVG_HARDWARE + 2)
    Public Const CVS_HARDWARE_ERR03 As Integer = (CVG_HARDWARE + 4)
    Public Const CVS_HARDWARE_ERR04 As Integer = (CVG_HARDWARE + 8)
    Public Const CVS_HARDWARE_ERR05 As Integer = (CVG_HARDWARE + 16)
    Public Const CVS_HARDWARE_ERR06 As Integer = (CVG_HARDWARE + 32)
    Public Const CVS_HARDWARE_ERR07 As Integer = (CVG_HARDWARE + 64)
    Public Const CVS_HARDWARE_ERR08 As Integer = (CVG_HARDWARE + 128)
    Public Const CVS_HARDWARE_ERR09 As Integer = (CVG_HARDWARE + 256)
    Public Const CVS_HARDWARE_ERR10 As Integer = (CVG_HARDWARE + 512)
    ''' <summary>
    ''' &amp;H40400 is CVG_HARDWARE + &amp;H400, the bit just above ERR10's &amp;H200, so this value
    ''' also falls inside the hardware group when masked.
    ''' </summary>
    Public Const STATUS_UNIT_RS422_STOP As Integer = &H40400

    Public Const CVS_SYSTEM_ERR01 As Integer = (CVG_SYSTEM + 1)


    ''' <summary>
    ''' Flash-programming states sit on the &amp;H100000 bit, running from &amp;H100001 for
    ''' FLSHPROG_IDLE to &amp;H100020 for OTHERS_ERR1.
    ''' </summary>
    Public Const CVS_FLSHPROG_IDLE As Integer = (CVG_FLSHPROG + 1)
    Public Const CVS_FLSHPROG_WRITING As Integer = (CVG_FLSHPROG + 2)
    Public Const CVS_FLSHPROG_FINISHED As Integer = (CVG_FLSHPROG + 4)
    Public Const CVS_FLSHPROG_DATA_ERR1 As Integer = (CVG_FLSHPROG + 8)
    Public Const CVS_FLSHPROG_DEVICE_ERR1 As Integer = (CVG_FLSHPROG + 16)
    Public Const CVS_FLSHPROG_OTHERS_ERR1 As Integer = (CVG_FLSHPROG + 32)
#End Region

#End Region
#Region "Unit Conectrol Status (UCS)"
    ''' <summary>
    ''' Apart from UCS_NON_ERROR, the unit codes share the &amp;H200000 bit (GROUP_DUNIT's value)
    ''' and number their low byte in sequence rather than by single bits. Values such as
    ''' &amp;H200011 through &amp;H20001F are therefore compared for equality, not masked. The upper
    ''' hex digit of the low byte separates the families named below: 1x jamming, 2x remaining
    ''' paper, 3x capstan, and so on.
    ''' </summary>
    Public Const UCS_NON_ERROR As Integer = 0
    Public Const UCS_JAMMING_SUPPLY_SENS_ON As Integer = &H200011
    Public Const UCS_JAMMING_SUPPLY_SENS_OFF As Integer = &H200012
    Public Const UCS_JAMMING_SLOT_SENS_ON As Integer = &H200013
    Public Const UCS_JAMMING_SLOT_SENS_OFF As Integer = &H200014
    Public Const UCS_JAMMING_PASS_SENS_ON As Integer = &H200015
    Public Const UCS_JAMMING_PASS_SENS_OFF As Integer = &H200016
    Public Const UCS_JAMMING_SHELL_SENS1_ON As Integer = &H200017
    Public Const UCS_JAMMING_SHELL_SENS1_OFF As Integer = &H200018
    Public Const UCS_JAMMING_SHELL_SENS2_ON As Integer = &H200019
    Public Const UCS_JAMMING_SHELL_SENS2_OFF As Integer = &H20001A
    Public Const UCS_JAMMING_EJECT_SENS_ON As Integer = &H20001B
    Public Const UCS_JAMMING_EJECT_SENS_OFF As Integer = &H20001C
    Public Const UCS_JAMMING_SLOT_FG_SENS As Integer = &H20001D
    Public Const UCS_JAMMING_SHELL_FG_SENS As Integer = &H20001E
    Public Const UCS_JAMMING_PAPER_JAM As Integer = &H20001F

    ''' <summary>
    ''' Remaining-paper codes run from &amp;H200021 to &amp;H200026, one per sensor named.
    ''' </summary>
    Public Const UCS_REMAIN_SUPPLY_SENS As Integer = &H200021
    Public Const UCS_REMAIN_SLOT_SENS As Integer = &H200022
    Public Const UCS_REMAIN_PASS_SENS As Integer = &H200023
    Public Const UCS_REMAIN_SHELL_SENS1 As Integer = &H200024
    Public Const UCS_REMAIN_SHELL_SENS2 As Integer = &H200025
    Public Const UCS_REMAIN_EJECT_SENS As Integer = &H200026


    Public Const UCS_CAPSTAN_TRAPZ_ERROR As Integer = &H200031

    Public Const UCS_SHELL_ROLLER_ERROR As Integer = &H200041

    Public Const UCS_PINCH_OPEN_ERROR As Integer = &H200051
    Public Const UCS_PINCH_CLOSE_ERROR As Integer = &H200052
    Public Const UCS_PINCH_INIT_ERROR As Integer = &H200053
    Public Const UCS_PINCH_POS_UNKNOWN As Integer = &H200054

    Public Const UCS_PASS_GUIDE_SUPPLY_ERROR As Integer = &H200061
    Public Const UCS_PASS_GUIDE_SHELL_ERROR As Integer = &H200062
    Public Const UCS_PASS_GUIDE_EJECT_ERROR As Integer = &H200063
    Public Const UCS_PASS_GUIDE_INIT_ERROR As Integer = &H200064
    Public Const UCS_PASS_GUIDE_POS_UNKNOWN As Integer = &H200065
    Public Const UCS_SIDE_GUIDE_HOME_ERROR As Integer = &H200071
    Public Const UCS_SIDE_GUIDE_POS_ERROR As Integer = &H200072
    Public Const UCS_SIDE_GUIDE_INIT_ERROR As Integer = &H200073

    Public Const UCS_ACT_GUIDE_HOME_ERROR As Integer = &H200081
    Public Const UCS_SHELL_ROTATE_HOME_ERROR As Integer = &H200091
    Public Const UCS_SHELL_ROTATE_REV_ERROR As Integer = &H200092

    Public Const UCS_LEVER_DOWN_ERROR As Integer = &H2000A1
    Public Const UCS_LEVER_LOCK_ERROR As Integer = &H2000A2
    Public Const UCS_LEVER_UP_ERROR As Integer = &H2000A3

    Public Const UCS_CUTTER_HOME_ERROR As Integer = &H2000B1
    Public Const UCS_CUTTER_AWAY_ERROR As Integer = &H2000B2
    Public Const UCS_CUTTER_INIT_ERROR As Integer = &H2000B3
    Public Const UCS_CUTTER_POS_UNKNOWN As Integer = &H2000B4

    Public Const UCS_TRAY_OUT As Integer = &H2000C1
    Public Const UCS_TOP_COVER_OPEN As Integer = &H2000D1

    Public Const UCS_SYSTEM_ERROR As Integer = &H2000F1
    Public Const UCS_NONCONNECT As Integer = &H2001F4

#End Region

#Region "Unit Error (UNIT_ERROR)"
    ''' <summary>
    ''' Several of these reuse UCS values. UNIT_ERROR_JAMMING_PASS (&amp;H200013) equals
    ''' UCS_JAMMING_SLOT_SENS_ON, UNIT_ERROR_JAMMING_REMOVE (&amp;H20001E) equals
    ''' UCS_JAMMING_SHELL_FG_SENS, and UNIT_ERROR_SKEW_REJECT (&amp;H200081) equals
    ''' UCS_ACT_GUIDE_HOME_ERROR. One status value can therefore match a name in both tables.
    ''' </summary>
    Public Const UNIT_ERROR_JAMMING_SUPPLY As Integer = &H200011      'ペーパージャム（供給部）
    Public Const UNIT_ERROR_JAMMING_PASS As Integer = &H200013      'ペーパージャム（通紙部）
    Public Const UNIT_ERROR_JAMMING_SHELL As Integer = &H200017      'ペーパージャム（カット部）
    Public Const UNIT_ERROR_JAMMING_EJECT As Integer = &H20001B       'ペーパージャム（排出部）
    Public Const UNIT_ERROR_JAMMING_REMOVE As Integer = &H20001E       'ペーパージャム（残紙）
    Public Const UNIT_ERROR_CAPSTAN_MOTOR As Integer = &H200031         'キャプスタンモーターエラー
    Public Const UNIT_ERROR_SHELL_MOTOR As Integer = &H200041         'シェルローラーモーターエラー
    Public Const UNIT_ERROR_PINCH As Integer = &H200051         'ピンチローラーios エラー
    Public Const UNIT_ERROR_PASS_GUIDE As Integer = &H200061         '通紙ガイドセンサーエラー
    Public Const UNIT_ERROR_SKEW_GUIDE As Integer = &H200071         'サイドガイドセンサーエラー
    Public Const UNIT_ERROR_SKEW_REJECT As Integer = &H200081         'サイドリジェクトソレノイドエラー
    Public Const UNIT_ERROR_SHELL_ROTATE As Integer = &H200091        'シェル回転指令エラー
    Public Const UNIT_ERROR_LEVER As Integer = &H2000A1        'レバーセンサーエラー
    Public Const UNIT_ERROR_CUTTER As Integer = &H2000B1        'カッターモーター・センサーエラー
    Public Const UNIT_ERROR_TRASHBOX_OUT As Integer = &H2000C1        'ゴミ箱挿入エラー
    Public Const UNIT_ERROR_COVER_OUT As Integer = &H2000D1        'トップカバー開閉センサーエラー
    Public Const UNIT_ERROR_SYSTEM As Integer = &H2000F1        'システムエラー

#End Region

#Region "Duplex Unit Update Status (DUNIT_UPD_STS)"
    ''' <summary>
    ''' A plain sequence 0 to 4 plus 99, to be compared with = rather than masked. The Short values
    ''' widen when compared with an Integer result.
    ''' </summary>
    Public Const DUNIT_UPD_STS_NON As Short = 0
    Public Const DUNIT_UPD_STS_IDLE As Short = 1
    Public Const DUNIT_UPD_STS_TRANSMITTING As Short = 2
    Public Const DUNIT_UPD_STS_REWRITING As Short = 3
    Public Const DUNIT_UPD_STS_NEND As Short = 4
    Public Const DUNIT_UPD_STS_ABEND As Short = 99

#End Region

#Region "Minilab Common"
    ''' <summary>
    ''' TGROUP_CXM0 is zero, and CXM1 to CXM4 use the same single bits as CVG_USUALLY through
    ''' CVG_SYSTEM (&amp;H10000 to &amp;H80000).
    ''' </summary>
    Public Const TGROUP_CXM0 As Integer = &H0&
    Public Const TGROUP_CXM1 As Integer = &H10000
    Public Const TGROUP_CXM2 As Integer = &H20000
    Public Const TGROUP_CXM3 As Integer = &H40000
    Public Const TGROUP_CXM4 As Integer = &H80000

#Region "CXM STATUS VALUE--------------------------------------------------------------------------------------"
    ''' <summary>
    ''' Each tower status is a TGROUP bit combined with a detail bit, e.g. STATUS_CXM_SHT_PJAM_B =
    ''' &amp;H10000 Or 2. Detail bits in the first group reach &amp;H8000
    ''' (STATUS_CXM_SHT_CORNER_OPEN = &amp;H18000), filling the low 16 bits without touching the
    ''' group bit.
    ''' </summary>
    Public Const STATUS_CXM_TOWER_NORMAL As Integer = &H0&
    Public Const STATUS_CXM_SHT_PJAM As Integer = &H10001
    Public Const STATUS_CXM_SHT_PJAM_B As Integer = &H10002
    Public Const STATUS_CXM_SHT_PJAM_A As Integer = &H10004
    Public Const STATUS_CXM_SHT_PJAM_CORNER As Integer = &H10008
    Public Const STATUS_CXM_SHT_COPEN As Integer = &H10010
    Public Const STATUS_CXM_SHT_COPENA As Integer = &H10020
    Public Const STATUS_CXM_SHT_COPENB As Integer = &H10040
    Public Const STATUS_CXM_SHT_COPENC As Integer = &H10080
    Public Const STATUS_CXM_SHT_COPEND As Integer = &H10100
    Public Const STATUS_CXM_SHT_DOPEN As Integer = &H10200
    Public Const STATUS_CXM_SHT_DOPENA As Integer = &H10400
    Public Const STATUS_CXM_SHT_DOPENB As Integer = &H10800
    Public Const STATUS_CXM_SHT_SYSERR As Integer = &H11000
    ''' <summary>
    ''' &amp;H14000 is the first group's bit plus detail bit &amp;H4000.
    ''' </summary>
    Public Const STATUS_CXM_RS422_NONC As Integer = &H14000
    Public Const STATUS_CXM_SHT_CORNER_OPEN As Integer = &H18000  '20090421 add

    ''' <summary>
    ''' Second-group values on &amp;H20000, from &amp;H20001 up to &amp;H20200.
    ''' </summary>
    Public Const STATUS_CXM_BP_PJAM As Integer = &H20001
    Public Const STATUS_CXM_BP_PJAM_A As Integer = &H20002
    Public Const STATUS_CXM_BP_PJAM_ABC As Integer = &H20004
    Public Const STATUS_CXM_BP_DOPEN As Integer = &H20008
    Public Const STATUS_CXM_BP_DOPENA As Integer = &H20010
    Public Const STATUS_CXM_BP_DOPENB As Integer = &H20020
    Public Const STATUS_CXM_BP_DOPENC As Integer = &H20040
    Public Const STATUS_CXM_BP_DOPEND As Integer = &H20080
    Public Const STATUS_CXM_BP_WDP As Integer = &H20100
    Public Const STATUS_CXM_BP_DOPENE As Integer = &H20200
    ' 2013/03/04 add Start
    Public Const STATUS_CXM_SRT_SENSON As Integer = &H40001
    Public Const STATUS_CXM_SRT_MAXERR As Integer = &H40002
    Public Const STATUS_CXM_SRT_SYSERR As Integer = &H40004
    Public Const STATUS_CXM_SRT_MOTERR As Integer = &H40008
    Public Const STATUS_CXM_SRT_TIMEOUT As Integer = &H40010
    ' 2013/03/04 add End
    Public Const STATUS_CXM_KIOSK_MODERR As Integer = &H80001
    Public Const STATUS_CXM_BP_MODERR As Integer = &H80002
    Public Const STATUS_CXM_TMP_MAXERR As Integer = &H80004
    Public Const STATUS_CXM_TMP_GRPERR As Integer = &H80008

#End Region


#End Region


#Region "Common Constants"

    ''' <summary>
    ''' Highest port index GetPrinterName accepts. It equals the upper bound of PnumArray's first
    ''' dimension, so any n from 0 to 10 indexes inside that array.
    ''' </summary>
    Public Const MAX_ARRAY_SIZE As Integer = 10

#End Region

    ''' <summary>
    ''' Rescans the ports and picks the active one. More than one match opens frmPortSetting as a
    ''' modal dialog, exactly one sets Printeridx from PrinterList(0).Number, and none sets -1. The
    ''' choice uses PrinterNum_DS rather than GetPrinterList's Boolean result, which is True exactly
    ''' when PrinterNum_DS is at least 1.
    ''' </summary>
    Sub SetPrinter()

        '通信回線の選択
        Call GetPrinterList()
        If PrinterNum_DS > 1 Then
            ' In this branch SetPrinter itself leaves Printeridx as it was.
            frmPortSetting.ShowDialog()
        ElseIf PrinterNum_DS = 1 Then
            ' Number holds a port index taken from a Short loop counter, so the conversion to
            ' Short fits.
            Printeridx = Convert.ToInt16(PrinterList(0).Number)
        Else
            ' -1 marks that no accepted printer was found.
            Printeridx = -1
        End If

    End Sub

    ''' <summary>
    ''' Builds a label for port n from two sources. The firmware text gives a model word pn, and
    ''' PnumArray(n, 0) and PnumArray(n, 1) give the prefix and the number, so row n must already be
    ''' filled. Returns "" when n is above MAX_ARRAY_SIZE, when the firmware call returns 0 or less,
    ''' or when the type byte is not listed.
    ''' </summary>
    Public Function GetPrinterName(ByVal n As Short) As String

        ' The 255 null characters give the library room to write, and ret then says how many of
        ' them hold text.
        Dim rs As String = New String(vbNullChar, 255)
        Dim pn As String = New String(vbNullChar, 255)
        Dim ret As Integer

        If n <= MAX_ARRAY_SIZE Then
            ' The firmware text is requested for every type, even types whose label ignores pn. A
            ' port that fails this call gets "" whatever its type byte.
            ret = GetFirmwVersion(n, rs)
            If ret <= 0 Then
                GetPrinterName = ""
                Exit Function
            End If

            ' Keeping the first ret characters drops the unused null padding before trimming.
            ' Substring would throw if ret exceeded 255, the buffer length.
            rs = rs.Substring(0, ret).Trim

            ' pn is the text before the first space or, if there is none, before the first
            ' underscore. "ABC 1.02" and "ABC_1.02" both give "ABC", while "ABC" alone gives "".
            ' The <= 0 test treats "not found" (-1) and a separator at position 0 alike.
            ret = rs.IndexOf(" ")
            If ret <= 0 Then
                ret = rs.IndexOf("_")
                If ret <= 0 Then
                    pn = ""
                Else
                    pn = rs.Substring(0, ret)
                End If
            Else
                pn = rs.Substring(0, ret)
            End If
            '通信回線使用(CV)の始まり

            Select Case PnumArray(n, 0)
                ' Only the CX, CXW and CY branches look at pn. The other branches take a fixed
                ' prefix from the type byte alone.
                Case CV_DEF
                    GetPrinterName = CV_NAME
                Case CW_DEF
                    ' 2013/03/04 modify Start
                    GetPrinterName = CW_NAME
                    ' 2013/03/04 modify End
                Case CX_DEF
                    ' pn must match exactly, case included. Any other word, an empty pn among
                    ' them, falls back to CX_NAME.
                    If pn = "DS40M" Then
                        GetPrinterName = DS40M_NAME
                    ElseIf pn = "CXM" Then        '2013/03/04 modify Start End
                        GetPrinterName = CXM_NAME
                    ElseIf pn = "DS40" Then
                        GetPrinterName = DS40_NAME
                    ElseIf pn = "CX" Then         ' 2013/03/04 add Start
                        GetPrinterName = CX_NAME    '20110401 changed line from 3 to dot
                    Else
                        GetPrinterName = CX_NAME
                    End If
                Case CXW_DEF
                    ' Same pattern for the CXW type: unmatched words, empty pn included, give
                    ' CXW_NAME.
                    If pn = "DS80M" Then
                        GetPrinterName = DS80M_NAME
                    ElseIf pn = "CXWM" Then
                        GetPrinterName = CXWM_NAME
                    ElseIf pn = "DS80" Then
                        GetPrinterName = DS80_NAME
                    ElseIf pn = "CXW" Then
                        GetPrinterName = CXW_NAME
                    Else
                        GetPrinterName = CXW_NAME
                    End If
                Case CY_DEF
                    ' The first two words both give DSRX1_NAME. Every other word, whether listed
                    ' or not, gives CY_NAME.
                    If pn = "DS-RX1CN" Then
                        GetPrinterName = DSRX1_NAME
                    ElseIf pn = "DS-RX1" Then
                        GetPrinterName = DSRX1_NAME
                    ElseIf pn = "CYCN" Then
                        GetPrinterName = CY_NAME
                    ElseIf pn = "CY" Then
                        GetPrinterName = CY_NAME
                    Else
                        GetPrinterName = CY_NAME
                    End If
                Case CW2_DEF
                    ' 2013/03/04 modify Start
                    GetPrinterName = CW2_NAME
                    ' 2013/03/04 modify End
                Case DSRX1TC_DEF
                    GetPrinterName = DPTC10_NAME
                Case DS80DUP_DEF
                    GetPrinterName = DS80DUP_NAME
                Case DS620_DEF
                    GetPrinterName = DS620_NAME
                Case DS620H_DEF
                    GetPrinterName = DS620H_NAME
                Case DS621_DEF
                    GetPrinterName = DS621_NAME
                Case DS820_DEF
                    GetPrinterName = DS820_NAME
                Case DIRS1_DEF
                    GetPrinterName = DIRS1_NAME
                ' Exit Function returns the tower label before the suffix is appended, so tower
                ' entries carry no number.
                Case TOWR_DEF
                    GetPrinterName = TOWER_NAME '2013/04/15 add
                    Exit Function
                ' An unlisted type byte yields "" and also skips the suffix.
                Case Else
                    GetPrinterName = ""
                    Exit Function
            End Select
            ' The "00" format pads the suffix byte to at least two digits: 5 gives "05", 12 gives
            ' "12" and 120 stays "120". Type byte CX_DEF with pn "CX" and suffix 7 thus yields
            ' "CX-07".
            GetPrinterName += String.Format("{0:00}", PnumArray(n, 1))
        Else
            ' Ports above index 10 get an empty label without querying the library.
            GetPrinterName = ""
        End If


    End Function
    ''' <summary>
    ''' Queries the library's port table and rebuilds PrinterList from ports whose type byte is
    ''' DS620_DEF, returning True when at least one was found. PrinterNum_DS is reset first, so
    ''' older PrinterList entries past the new count stay in the array but fall outside the counted
    ''' range.
    ''' </summary>
    Public Function GetPrinterList() As Boolean
        Dim i As Short
        ' Only the first 20 characters are encoded, and each digit is one byte in UTF-8. arr is
        ' therefore exactly 20 bytes, room for ten two-byte port entries, and the characters give
        ' the buffer its starting content.
        Dim dt() As Char = "0123456789012345678900".ToCharArray
        Dim arr() As Byte
        Dim hObj As Runtime.InteropServices.GCHandle
        Dim pObj As IntPtr

        PrinterNum_DS = 0

        ' Code page 65001 is UTF-8.
        arr = System.Text.Encoding.GetEncoding(65001).GetBytes(dt, 0, 20)
        ' The array is pinned because its address is handed to the library as an IntPtr. The
        ' garbage collector must not move it while GetPrinterPortNum writes into it.
        hObj = Runtime.InteropServices.GCHandle.Alloc(arr, Runtime.InteropServices.GCHandleType.Pinned)        'パラメータ　引き渡し用バッファー
        pObj = hObj.AddrOfPinnedObject                                                                  'バッファーポインター取得

        ' The count is stored in a Short. The 20 passed ByRef tells the library the buffer's size
        ' in bytes.
        PrinterNum = GetPrinterPortNum(pObj, 20)                                                                'プリンター探索
        If PrinterNum > 0 Then
            ' The filter is set once per scan, and only when ports exist, before any port is
            ' unpacked.
            SetPrinterFilter(PRINTER_FILTER_ON)
            For i = 0 To PrinterNum - 1
                ' Port i occupies bytes 2i and 2i+1, so for i = 3 the type byte comes from arr(6)
                ' and the suffix byte from arr(7).
                PnumArray(i, 0) = arr(i * 2)
                PnumArray(i, 1) = arr(i * 2 + 1)
                ' The row is copied into PnumArray before this test because GetPrinterName reads
                ' PnumArray(i, 0) and PnumArray(i, 1) to build the label.
                If PnumArray(i, 0) = DS620_DEF Then
                    PrinterList(PrinterNum_DS).Name = GetPrinterName(i)
                    ' Records the port index i, not the slot index PrinterNum_DS.
                    PrinterList(PrinterNum_DS).Number = i
                    PrinterNum_DS += 1
                End If
            Next
        End If
        ' Freeing after the loop keeps the buffer pinned while the library writes it and the loop
        ' reads it. arr remains a usable managed array after the pin is released.
        hObj.Free()

        If PrinterNum_DS < 1 Then
            Return False
        Else
            Return True
        End If

    End Function

    ''' <summary>
    ''' Sends a text command. Cmd becomes UTF-8 bytes, which are pinned and passed with dwCmdLen.
    ''' dwCmdLen goes to the library as given rather than bufComand.Length, so it counts encoded
    ''' bytes: "ABC" is 3 bytes, and each kana character takes 3 bytes, so two kana need 6.
    ''' </summary>
    Public Function CvSetCommand(ByVal lPortNum As Integer, ByVal Cmd As String, ByVal dwCmdLen As Integer) As Integer

        Dim bufComand() As Byte
        Dim pCommand As IntPtr
        Dim arrayObj As Runtime.InteropServices.GCHandle
        Dim idx As Integer
        Dim x As Integer
        Dim y As Integer
        Dim s As String = String.Empty
        Dim multiple As StringBuilder = New StringBuilder()
        Dim CmdID As String = String.Empty


        bufComand = System.Text.Encoding.GetEncoding(65001).GetBytes(Cmd)                       'UTF8で文字列をByte配列に変換
        arrayObj = Runtime.InteropServices.GCHandle.Alloc(bufComand, Runtime.InteropServices.GCHandleType.Pinned)       'ByTe配列をポインター化する
        pCommand = arrayObj.AddrOfPinnedObject                                          'BYte配列へのポインター
        ' The native result is returned unchanged. The pin is released right after the call, so
        ' the bytes are only held in place for its duration.
        CvSetCommand = CvSetCommand_(lPortNum, pCommand, dwCmdLen)
        arrayObj.Free()

    End Function

    ''' <summary>
    ''' Same path as CvSetCommand but takes bytes directly, so binary content is sent without a text
    ''' encoding step. The library reads dwLen bytes from the start of the pinned array, so dwLen
    ''' should not exceed ByteArray.Length.
    ''' </summary>
    Function CvSetData(ByVal lPortNum As Integer, ByVal ByteArray() As Byte, ByVal dwLen As Integer) As Integer

        Dim pCommand As IntPtr
        Dim arrayObj As Runtime.InteropServices.GCHandle

        arrayObj = Runtime.InteropServices.GCHandle.Alloc(ByteArray, Runtime.InteropServices.GCHandleType.Pinned)       'ByTe配列をポインター化する
        pCommand = arrayObj.AddrOfPinnedObject                                          'BYte配列へのポインター
        CvSetData = CvSetCommand_(lPortNum, pCommand, dwLen)
        arrayObj.Free()

    End Function

    ''' <summary>
    ''' Sends Cmd as CvSetCommand does and also receives a reply. rb serves as the library's string
    ''' buffer, so it must already hold at least dwRetBuffSize characters. dwRetLen comes back ByRef
    ''' with the length the library reports, and the function returns the native result.
    ''' </summary>
    Function CvGetCommand(ByVal lPortNum As Integer, ByVal Cmd As String, ByVal dwCmdLen As Integer, ByRef rb As String, ByVal dwRetBuffSize As Integer, ByRef dwRetLen As Integer) As Integer

        Dim bufComand() As Byte
        Dim pCommand As IntPtr
        Dim arrayObj As Runtime.InteropServices.GCHandle
        Dim ret As Integer
        bufComand = System.Text.Encoding.GetEncoding(65001).GetBytes(Cmd)                       'UTF8で文字列をByte配列に変換
        arrayObj = Runtime.InteropServices.GCHandle.Alloc(bufComand, Runtime.InteropServices.GCHandleType.Pinned)       'ByTe配列をポインター化する
        pCommand = arrayObj.AddrOfPinnedObject                                          'BYte配列へのポインター
        ' rb is ByRef in this wrapper, so the reply written into the native buffer reaches the
        ' caller's variable.
        ret = CvGetCommand_(lPortNum, pCommand, dwCmdLen, rb, dwRetBuffSize, dwRetLen)

        arrayObj.Free()

        Return ret

    End Function

    ''' <summary>
    ''' Works like CvGetCommand without a returned length. The reply arrives only through rb, sized
    ''' by dwRetBuffSize, and through the result value.
    ''' </summary>
    Function CvGetCommandEX(ByVal lPortNum As Integer, ByVal Cmd As String, ByVal dwCmdLen As Integer, ByRef rb As String, ByVal dwRetBuffSize As Integer) As Integer

        Dim bufComand() As Byte
        Dim pCommand As IntPtr
        Dim arrayObj As Runtime.InteropServices.GCHandle
        Dim re As Integer

        bufComand = System.Text.Encoding.GetEncoding(65001).GetBytes(Cmd)                       'UTF8で文字列をByte配列に変換
        arrayObj = Runtime.InteropServices.GCHandle.Alloc(bufComand, Runtime.InteropServices.GCHandleType.Pinned)       'ByTe配列をポインター化する
        pCommand = arrayObj.AddrOfPinnedObject                                          'BYte配列へのポインター

        re = CvGetCommandEX_(lPortNum, pCommand, dwCmdLen, rb, dwRetBuffSize)

        arrayObj.Free()

        Return re

    End Function


    '20190424 add
    Public Function SetCommand(ByVal lPortNum As Integer, ByVal Cmd As String, ByVal dwCmdLen As Integer) As Integer

        ' Same encode, pin, call and free sequence as CvSetCommand, but through the SetCommand
        ' export. dwCmdLen again counts encoded bytes.
        Dim bufComand() As Byte
        Dim pCommand As IntPtr
        Dim arrayObj As Runtime.InteropServices.GCHandle

        bufComand = System.Text.Encoding.GetEncoding(65001).GetBytes(Cmd)                       'UTF8で文字列をByte配列に変換
        arrayObj = Runtime.InteropServices.GCHandle.Alloc(bufComand, Runtime.InteropServices.GCHandleType.Pinned)       'ByTe配列をポインター化する
        pCommand = arrayObj.AddrOfPinnedObject                                          'BYte配列へのポインター
        SetCommand = SetCommand_(lPortNum, pCommand, dwCmdLen)
        arrayObj.Free()

    End Function

    ''' <summary>
    ''' Uses the GetCommandEX export the way CvGetCommandEX uses its Cv export: a pinned UTF-8
    ''' command goes in, and the reply comes back in rb, which needs dwRetBuffSize characters of
    ''' room.
    ''' </summary>
    Public Function GetCommandEX(ByVal lPortNum As Integer, ByVal Cmd As String, ByVal dwCmdLen As Integer, ByRef rb As String, ByVal dwRetBuffSize As Integer) As Integer

        Dim bufComand() As Byte
        Dim pCommand As IntPtr
        Dim arrayObj As Runtime.InteropServices.GCHandle
        Dim re As Integer

        bufComand = System.Text.Encoding.GetEncoding(65001).GetBytes(Cmd)                       'UTF8で文字列をByte配列に変換
        arrayObj = Runtime.InteropServices.GCHandle.Alloc(bufComand, Runtime.InteropServices.GCHandleType.Pinned)       'ByTe配列をポインター化する
        pCommand = arrayObj.AddrOfPinnedObject                                          'BYte配列へのポインター

        re = GetCommandEX_(lPortNum, pCommand, dwCmdLen, rb, dwRetBuffSize)

        arrayObj.Free()

        Return re

    End Function

    ''' <summary>
    ''' Writes one block of firmware bytes. The caller's array is pinned in place, dwLen bytes from
    ''' its start are sent, and the pin is released once the call returns. dwLen may be smaller than
    ''' ByteArray.Length, and bytes past it are then outside the length given to the library.
    ''' </summary>
    Public Function SetFirmwDataWrite(ByVal lPortNum As Integer, ByVal ByteArray() As Byte, ByVal dwLen As Integer) As Integer

        Dim ret As Integer
        Dim pBuff As IntPtr
        Dim arrayObj As Runtime.InteropServices.GCHandle

        arrayObj = Runtime.InteropServices.GCHandle.Alloc(ByteArray, Runtime.InteropServices.GCHandleType.Pinned)       'ByTe配列をポインター化する
        pBuff = arrayObj.AddrOfPinnedObject                                             'BYte配列へのポインター
        ret = SetFirmwDataWrite_(lPortNum, pBuff, dwLen)
        arrayObj.Free()

        Return ret

    End Function

    ''' <summary>
    ''' Same pinning sequence as SetFirmwDataWrite, but the block goes to the SetDunitFirmwDataWrite
    ''' export.
    ''' </summary>
    Public Function SetDunitFirmwDataWrite(ByVal lPortNum As Integer, ByVal ByteArray() As Byte, ByVal dwLen As Integer) As Integer

        Dim ret As Integer
        Dim pBuff As IntPtr
        Dim arrayObj As Runtime.InteropServices.GCHandle

        arrayObj = Runtime.InteropServices.GCHandle.Alloc(ByteArray, Runtime.InteropServices.GCHandleType.Pinned)       'ByTe配列をポインター化する
        pBuff = arrayObj.AddrOfPinnedObject                                             'BYte配列へのポインター
        ret = SetDunitFirmwDataWrite_(lPortNum, pBuff, dwLen)
        arrayObj.Free()

        Return ret

    End Function

    ''' <summary>
    ''' Reaches the same SetFirmwDataWrite export as SetFirmwDataWrite, since both Declares alias
    ''' it. Only the wrapper name differs.
    ''' </summary>
    Public Function CvSetFirmwDataWrite(ByVal lPortNum As Integer, ByVal ByteArray() As Byte, ByVal dwLen As Integer) As Integer

        Dim ret As Integer
        Dim pBuff As IntPtr
        Dim arrayObj As Runtime.InteropServices.GCHandle

        arrayObj = Runtime.InteropServices.GCHandle.Alloc(ByteArray, Runtime.InteropServices.GCHandleType.Pinned)       'ByTe配列をポインター化する
        pBuff = arrayObj.AddrOfPinnedObject                                             'BYte配列へのポインター
        ret = CvSetFirmwDataWrite_(lPortNum, pBuff, dwLen)
        arrayObj.Free()

        Return ret

    End Function

    ''' <summary>
    ''' Sends a version string as UTF-8 bytes to the CvSetColorDataVersion export, with dwCmdLen as
    ''' the byte count. It differs from SetColorDataVersion only in the export it calls.
    ''' </summary>
    Public Function CvSetColorDataVersion(ByVal lPortNum As Integer, ByVal Cmd As String, ByVal dwCmdLen As Integer) As Integer

        Dim ret As Integer
        Dim bufComand() As Byte
        Dim pCommand As IntPtr
        Dim arrayObj As Runtime.InteropServices.GCHandle

        bufComand = System.Text.Encoding.GetEncoding(65001).GetBytes(Cmd)                       'UTF8で文字列をByte配列に変換
        arrayObj = Runtime.InteropServices.GCHandle.Alloc(bufComand, Runtime.InteropServices.GCHandleType.Pinned)       'ByTe配列をポインター化する
        pCommand = arrayObj.AddrOfPinnedObject                                          'BYte配列へのポインター
        ret = CvSetColorDataVersion_(lPortNum, pCommand, dwCmdLen)
        arrayObj.Free()

        Return ret

    End Function

    ''' <summary>
    ''' Same as CvSetColorDataVersion but through the SetColorDataVersion export. The string is
    ''' encoded, pinned for the call, then released.
    ''' </summary>
    Public Function SetColorDataVersion(ByVal lPortNum As Integer, ByVal Cmd As String, ByVal dwCmdLen As Integer) As Integer

        Dim ret As Integer
        Dim bufComand() As Byte
        Dim pCommand As IntPtr
        Dim arrayObj As Runtime.InteropServices.GCHandle

        bufComand = System.Text.Encoding.GetEncoding(65001).GetBytes(Cmd)                       'UTF8で文字列をByte配列に変換
        arrayObj = Runtime.InteropServices.GCHandle.Alloc(bufComand, Runtime.InteropServices.GCHandleType.Pinned)       'ByTe配列をポインター化する
        pCommand = arrayObj.AddrOfPinnedObject                                          'BYte配列へのポインター
        ret = SetColorDataVersion_(lPortNum, pCommand, dwCmdLen)
        arrayObj.Free()

        Return ret

    End Function

    ''' <summary>
    ''' Pins the caller's bytes and sends dwLen of them. Through its Declare's alias it reaches the
    ''' same SetColorDataWrite export as SetColorDataWrite.
    ''' </summary>
    Public Function CvSetColorDataWrite(ByVal lPortNum As Integer, ByVal ByteArray() As Byte, ByVal dwLen As Integer) As Integer

        Dim ret As Integer
        Dim pBuff As IntPtr
        Dim arrayObj As Runtime.InteropServices.GCHandle

        arrayObj = Runtime.InteropServices.GCHandle.Alloc(ByteArray, Runtime.InteropServices.GCHandleType.Pinned)       'ByTe配列をポインター化する
        pBuff = arrayObj.AddrOfPinnedObject                                             'BYte配列へのポインター
        ret = CvSetColorDataWrite_(lPortNum, pBuff, dwLen)
        arrayObj.Free()

        Return ret

    End Function

    ''' <summary>
    ''' Same pinning sequence for color data through SetColorDataWrite_. The returned value is the
    ''' native result, unchanged.
    ''' </summary>
    Public Function SetColorDataWrite(ByVal lPortNum As Integer, ByVal ByteArray() As Byte, ByVal dwLen As Integer) As Integer

        Dim ret As Integer
        Dim pBuff As IntPtr
        Dim arrayObj As Runtime.InteropServices.GCHandle

        arrayObj = Runtime.InteropServices.GCHandle.Alloc(ByteArray, Runtime.InteropServices.GCHandleType.Pinned)       'ByTe配列をポインター化する
        pBuff = arrayObj.AddrOfPinnedObject                                             'BYte配列へのポインター
        ret = SetColorDataWrite_(lPortNum, pBuff, dwLen)
        arrayObj.Free()

        Return ret

    End Function

End Module
