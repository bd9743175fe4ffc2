''' <summary>
''' Exposes a native scanner DLL to .NET through Declare functions, together with the enums, flag
''' constants and structures used by their arguments and results. Every call goes straight to the
''' DLL with no wrapper, so Set/Get pairs pass values through unchanged, and callers do their own
''' range and bit checks with the constants here. Status-style results arrive as UInteger and can be
''' matched against OMR_STATUS after conversion. Most setting and reading functions return Int32,
''' the same width as SR_FUNCTION_FAIL. Output buffers are declared ByRef Byte, so the DLL receives
''' the address of the byte passed, which makes the first element of a byte array the argument to
''' use.
''' </summary>
Public Module Omrapi

    ''' <summary>
    ''' A Declare without Ansi, Unicode or Auto marshals with ANSI rules, and that applies to every
    ''' String and Char parameter in this module. The Alias repeats the function name, so it has no
    ''' effect.
    ''' </summary>
    Public Declare Function OMR_OpenDeviceUSB Lib "OMRAPI.dll" Alias "OMR_OpenDeviceUSB" () As UInteger
    Public Declare Function OMR_CloseDevice Lib "OMRAPI.dll" () As UInteger
    Public Declare Function OMR_GetLastError Lib "OMRAPI.dll" () As UInteger
    ''' <summary>
    ''' Returns a raw pointer rather than a String, so the caller must turn it into text. iLanguage
    ''' is a bare Int32 with no enum restricting its values.
    ''' </summary>
    Public Declare Function OMR_FormatMessage Lib "OMRAPI.dll" (ByVal status As UInteger, ByVal iLanguage As Int32) As IntPtr

    ''' <summary>
    ''' Members without an explicit value count up from the one before, so SR_UNSUCCESSFUL is 1 and
    ''' SR_WRONG_RESPONSE is 7. The underlying type is Integer, while OMR_GetLastError and similar
    ''' functions return UInteger, so convert before comparing.
    ''' </summary>
    Public Enum OMR_STATUS
        SR_SUCCESS = &H0
        SR_UNSUCCESSFUL
        SR_DISCONNECTED
        SR_WRONG_PARAMETER
        SR_MEMORY_ERROR
        SR_TIMEOUT
        SR_RECEIVE_NAK
        SR_WRONG_RESPONSE
        ''' <summary>
        ''' Within each lettered group the low 16 bits count up from 0 while the upper bits stay
        ''' fixed, for example A1 &amp;H10000 through A8 &amp;H10007. Names that differ only by an F
        ''' or B suffix, such as B1F &amp;H1020000 and B1B &amp;H2020000, differ only in the top
        ''' byte.
        ''' </summary>
        SR_ERROR_STATUS_A1 = &H10000
        SR_ERROR_STATUS_A2 = &H10001
        SR_ERROR_STATUS_A3 = &H10002
        SR_ERROR_STATUS_A4 = &H10003
        SR_ERROR_STATUS_A5 = &H10004
        SR_ERROR_STATUS_A6 = &H10005
        SR_ERROR_STATUS_A7 = &H10006
        SR_ERROR_STATUS_A8 = &H10007
        SR_ERROR_STATUS_B1F = &H1020000
        SR_ERROR_STATUS_B2F = &H1020001
        SR_ERROR_STATUS_B3F = &H1020002
        SR_ERROR_STATUS_B4F = &H1020003
        SR_ERROR_STATUS_B5F = &H1020004
        SR_ERROR_STATUS_B6F = &H1020005
        SR_ERROR_STATUS_B7F = &H1020006
        SR_ERROR_STATUS_B1B = &H2020000
        SR_ERROR_STATUS_B2B = &H2020001
        SR_ERROR_STATUS_B3B = &H2020002
        SR_ERROR_STATUS_B4B = &H2020003
        SR_ERROR_STATUS_B5B = &H2020004
        SR_ERROR_STATUS_B6B = &H2020005
        SR_ERROR_STATUS_B7B = &H2020006
        SR_ERROR_STATUS_C1 = &H3030000
        SR_ERROR_STATUS_C2 = &H3030001
        SR_ERROR_STATUS_C3 = &H3030002
        SR_ERROR_STATUS_C4 = &H3030003
        SR_ERROR_STATUS_C5 = &H3030004
        SR_ERROR_STATUS_C6 = &H3030005
        SR_ERROR_STATUS_C7 = &H3030006
        SR_ERROR_STATUS_D1 = &H4040000
        SR_ERROR_STATUS_D2 = &H4040001
        SR_ERROR_STATUS_D3 = &H4040002
        SR_ERROR_STATUS_D4 = &H4040003
        SR_ERROR_STATUS_D5 = &H4040004
        SR_ERROR_STATUS_D6 = &H4040005
        SR_ERROR_STATUS_E1 = &H5050000
        SR_ERROR_STATUS_E2 = &H5050001
        SR_ERROR_STATUS_E3 = &H5050002
        SR_ERROR_STATUS_E4 = &H5050003
        SR_ERROR_STATUS_E5 = &H5050004
        SR_ERROR_STATUS_E6 = &H5050005
        SR_ERROR_STATUS_F1 = &H1F060000
        SR_ERROR_STATUS_F2 = &H1F060001
        SR_ERROR_STATUS_F3 = &H1F060002
        SR_ERROR_STATUS_F4 = &H1F060003
        SR_ERROR_STATUS_F5 = &H1F060004
        SR_ERROR_STATUS_F6 = &H1F060005
        SR_ERROR_STATUS_F7 = &H1F060006
        SR_ERROR_STATUS_G1 = &H20070000
        SR_ERROR_STATUS_G2 = &H25070001
        SR_ERROR_STATUS_H1 = &H30080000
        SR_ERROR_STATUS_H2 = &H30080001
        SR_ERROR_STATUS_H3 = &H30080002
        SR_ERROR_STATUS_H4 = &H30080003
        SR_ERROR_STATUS_I1 = &H35090000
        SR_ERROR_STATUS_I2 = &H35090001
        SR_ERROR_STATUS_I3 = &H35090002
        SR_ERROR_STATUS_P1 = &H42100000
        SR_ERROR_STATUS_P2 = &H43100001
        SR_ERROR_STATUS_P3 = &H44100002
        SR_ERROR_STATUS_P4 = &H45100003
        SR_ERROR_STATUS_Q1 = &H40110000
        SR_ERROR_STATUS_Q2 = &H40110001
        SR_ERROR_STATUS_Q3 = &H40110002
        SR_ERROR_STATUS_Q4 = &H40110003
        SR_ERROR_STATUS_R1 = &H40120000
        SR_ERROR_STATUS_R2 = &H40120001
        SR_ERROR_STATUS_R3 = &H40120002
        SR_ERROR_STATUS_R4M = &H40120003
        SR_ERROR_STATUS_R4F = &H41120003
        SR_ERROR_STATUS_R4B = &H42120003
        SR_ERROR_STATUS_R5M = &H40120004
        SR_ERROR_STATUS_R5F = &H41120004
        SR_ERROR_STATUS_R5B = &H42120004
        SR_ERROR_STATUS_S1F = &H41130000
        SR_ERROR_STATUS_S2F = &H41130001
        SR_ERROR_STATUS_S1B = &H42130002
        SR_ERROR_STATUS_S2B = &H42130003
        SR_ERROR_STATUS_S3 = &H40130002
        SR_ERROR_STATUS_S4 = &H40130003
        SR_ERROR_STATUS_T1 = &H40140000
        SR_ERROR_STATUS_T2 = &H40140001
        SR_ERROR_STATUS_T3 = &H40140002
        SR_ERROR_STATUS_T4 = &H45140003
        SR_ERROR_STATUS_T5 = &H45140004
        SR_ERROR_STATUS_T6 = &H45140005
        ''' <summary>
        ''' &amp;HFFFFFFFF is an Integer literal in VB, so this member is -1. Under VB's default
        ''' overflow checking, converting a UInteger of &amp;HFFFFFFFF to this enum throws instead
        ''' of landing here.
        ''' </summary>
        SR_ERROR_TERM = &HFFFFFFFF

    End Enum

    Public Declare Function OMR_GetST Lib "OMRAPI.dll" _
        (ByVal iPage As Int32) As Byte

    ''' <summary>
    ''' ENABLE and MODULO16 are both 1, and the members after them continue from there: MODULO11 is
    ''' 2, up to RUNES at 7. A value read back cannot tell ENABLE from MODULO16, and a Select Case
    ''' matches whichever of the two is listed first. INITIAL is Integer.MinValue.
    ''' </summary>
    Public Enum SR_BARCODE_CD
        SR_BARCODE_CD_INITIAL = &H80000000
        SR_BARCODE_CD_DISABLE = 0
        SR_BARCODE_CD_ENABLE
        SR_BARCODE_CD_MODULO16 = 1
        SR_BARCODE_CD_MODULO11
        SR_BARCODE_CD_MODULO10WAIT2
        SR_BARCODE_CD_MODULO10WAIT3
        SR_BARCODE_CD_7DR
        SR_BARCODE_CD_MODULO11W
        SR_BARCODE_CD_RUNES

    End Enum

    ''' <summary>
    ''' Values run from 0 for MAIN to 5 for STACKER.
    ''' </summary>
    Public Enum SR_UNIT
        SR_UNIT_MAIN
        SR_UNIT_FRONT
        SR_UNIT_BACK
        SR_UNIT_BARCODE
        SR_UNIT_PRINTER
        SR_UNIT_STACKER
    End Enum

    ''' <summary>
    ''' Counting starts explicitly at 1, giving FRONT_EDGE 1 through BETWEEN_MARK 6, so no member is
    ''' 0. INITIAL is Integer.MinValue and sits well away from the mode values.
    ''' </summary>
    Public Enum SR_READ
        SR_READ_FRONT_EDGE = 1
        SR_READ_REAR_EDGE
        SR_READ_DIRECT
        SR_READ_FACOM
        SR_READ_BETWEEN_MARK_NO_SPACE
        SR_READ_BETWEEN_MARK
        SR_READ_INITIAL = &H80000000

    End Enum

    ''' <summary>
    ''' FRONT is 0 and BACK is 1, so an array indexed by page needs SR_PAGE_MAX (2) elements.
    ''' </summary>
    Public Enum SR_PAGE
        SR_PAGE_FRONT = 0
        SR_PAGE_BACK

    End Enum

    ''' <summary>
    ''' Three scales share the values 1 to 5. 64_GPM2, 80_MICRON and 55_KG are all 1, and 157_GPM2,
    ''' 190_MICRON and 135_KG are all 5. Any of these names converts to the same Int32, and ToString
    ''' on a read-back value may show a name from any of the scales. Auto-detect is 0.
    ''' </summary>
    Public Enum SR_THICKNESS
        SR_THICKNESS_AUTO_DETECT = 0
        SR_THICKNESS_64_GPM2 = 1
        SR_THICKNESS_84_GPM2
        SR_THICKNESS_105_GPM2
        SR_THICKNESS_128_GPM2
        SR_THICKNESS_157_GPM2
        SR_THICKNESS_INITIAL = &H80000000
        SR_THICKNESS_80_MICRON = 1
        SR_THICKNESS_110_MICRON
        SR_THICKNESS_130_MICRON
        SR_THICKNESS_160_MICRON
        SR_THICKNESS_190_MICRON

        SR_THICKNESS_55_KG = 1
        SR_THICKNESS_72_KG
        SR_THICKNESS_90_KG
        SR_THICKNESS_110_KG
        SR_THICKNESS_135_KG

    End Enum

    ''' <summary>
    ''' Hex literals from &amp;H80000000 upward are Integer in VB, so this Const and every other
    ''' &amp;H80000000 constant here equals Integer.MinValue (-2147483648).
    ''' </summary>
    Public Const SR_INITIAL = &H80000000

    Public Const SR_DISABLE = 0
    Public Const SR_ENABLE = 1

    ''' <summary>
    ''' This Const is inferred as Integer. Comparing it with a UInteger result widens both sides to
    ''' Long, so an all-ones UInteger reads as 4294967295 and never equals this -1.
    ''' </summary>
    Public Const SR_FUNCTION_FAIL = -1

    Public Const SR_PAGE_MAX = 2
    Public Const SR_COL_MAX = 48
    Public Const SR_ROW_MAX = 155

    Public Const SR_MODE_AUTO = 0
    Public Const SR_MODE_MANUAL = 1

    ''' <summary>
    ''' Each warning is a single bit within bits 16 to 21, so warnings combine with Or. SR_WARN_ALL
    ''' (&amp;H3F0000) is exactly the Or of all six: &amp;H200000 + &amp;H100000 + &amp;H80000 +
    ''' &amp;H40000 + &amp;H20000 + &amp;H10000.
    ''' </summary>
    Public Const SR_WARN_MARK_SKEW = &H200000
    Public Const SR_WARN_LEFT_SKEW = &H100000
    Public Const SR_WARN_DF_ERROR = &H80000
    Public Const SR_WARN_TM_ERROR = &H40000
    Public Const SR_WARN_HOPPER_EMPTY = &H20000
    Public Const SR_WARN_AUTO_REJECT = &H10000
    Public Const SR_WARN_NONE = &H0

    Public Const SR_WARN_ALL = &H3F0000
    ''' <summary>
    ''' Bit 28 lies outside SR_WARN_ALL, so (x And SR_WARN_ALL) is 0 for this value and it never
    ''' overlaps a warning bit.
    ''' </summary>
    Public Const SR_WARN_INITIAL = &H10000000

    ''' <summary>
    ''' DISABLE (0) lies below the MIN..MAX range of 1 to 5, so a range check on MIN..MAX rejects
    ''' it; test for it separately. INITIAL is a third, negative case.
    ''' </summary>
    Public Const SR_BUZZER_DISABLE = 0
    Public Const SR_BUZZER_MIN = 1
    Public Const SR_BUZZER_MAX = 5
    Public Const SR_BUZZER_INITIAL = &H80000000
    Public Const SR_ID_LENGTH_MAX = 20

    ''' <summary>
    ''' As with the buzzer, 0 disables, enabled values run from 1 to 60, and INITIAL is
    ''' Integer.MinValue, so validation has three distinct cases. The standby constants follow the
    ''' same pattern.
    ''' </summary>
    Public Const SR_SLEEPTIME_INITIAL = &H80000000
    Public Const SR_SLEEPTIME_DISABLE = 0

    Public Const SR_SLEEPTIME_MIN = 1
    Public Const SR_SLEEPTIME_MAX = 60
    Public Const SR_STANDBYTIME_DISABLE = 0

    Public Const SR_STANDBYTIME_MIN = 1
    Public Const SR_STANDBYTIME_MAX = 60

    Public Const SR_HOPPER_DOWN = 0
    Public Const SR_HOPPER_UP = 1

    Public Const SR_MARK_TYPE_16 = 16
    Public Const SR_MARK_TYPE_256 = 256

    ''' <summary>
    ''' These are single-bit masks for testing with And. For example, (word And SR_SENSOR_INPS)
    ''' &lt;&gt; 0 means that bit is set.
    ''' </summary>
    Public Const SR_SENSOR_OUTPS = &H20000000
    Public Const SR_SENSOR_RDPS = &H10000000
    Public Const SR_SENSOR_INPS = &H8000000
    Public Const SR_SENSOR_PS0 = &H4000000
    Public Const SR_SENSOR_UPPS = &H2000000
    Public Const SR_SENSOR_DWPS = &H1000000
    Public Const SR_SENSOR_SKS = &H100000
    Public Const SR_SENSOR_MAIN_CVR = &H10000

    Public Const SR_SENSOR_SPS = &H400
    Public Const SR_SENSOR_MPS = &H200
    Public Const SR_SENSOR_P2PS = &H100
    ''' <summary>
    ''' STK_CVR1 and STK_CVR are both &amp;H1, so both names test the same bit.
    ''' </summary>
    Public Const SR_SENSOR_STK_CVR1 = &H1
    Public Const SR_SENSOR_STK_CVR = &H1
    ''' <summary>
    ''' Fields are packed into nibbles: stacker in bits 28 to 31, printer 24 to 27, bar code 20 to
    ''' 23, back 16 to 19, sensor type 4 to 7 and pitch 0 to 3. Mask first, then compare; for
    ''' example, info And SR_DEVICE_UNIT_BARCODE_MASK giving &amp;H200000 matches BARCODE_H. Each
    ''' *_ERR value lies inside its own mask.
    ''' </summary>
    Public Const SR_DEVICE_UNIT_STACKER_MASK = &HF0000000
    Public Const SR_DEVICE_UNIT_STACKER = &H10000000
    Public Const SR_DEVICE_UNIT_STACKER_ERR = &H80000000
    Public Const SR_DEVICE_UNIT_PRINTER_MASK = &HF000000
    Public Const SR_DEVICE_UNIT_PRINTER = &H1000000
    Public Const SR_DEVICE_UNIT_PRINTER_ERR = &H8000000
    Public Const SR_DEVICE_UNIT_BARCODE_MASK = &HF00000
    Public Const SR_DEVICE_UNIT_BARCODE_V = &H100000
    Public Const SR_DEVICE_UNIT_BARCODE_H = &H200000
    Public Const SR_DEVICE_UNIT_BARCODE_ERR = &H800000
    Public Const SR_DEVICE_UNIT_BACK_MASK = &HF0000
    Public Const SR_DEVICE_UNIT_BACK = &H10000
    Public Const SR_DEVICE_SENSOR_TYPE_MASK = &HF0
    Public Const SR_DEVICE_SENSOR_TYPE_ERR = &H80
    Public Const SR_DEVICE_SENSOR_PITCH_MASK = &HF
    ''' <summary>
    ''' PITCH_ERR equals the whole pitch mask, so the error case is the pitch field set to all ones
    ''' (&amp;HF), not a single flag bit.
    ''' </summary>
    Public Const SR_DEVICE_SENSOR_PITCH_ERR = &HF

    Public Const SR_MACHINENAME_SR2300 = "SR-2300"
    Public Const SR_MACHINENAME_SR5500 = "SR-5500"
    Public Const SR_MACHINENAME_SR3500 = "SR-3500"

    Public Const SR_MACHINENAME_SR6000 = "SR-6000"
    Public Const SR_MACHINENAME_SR6500 = "SR-6500"

    Public Const SR_MACHINENAME_SR1800 = "SR-1800"

    Public Enum SR_STRING
        SR_STRING_NORMAL
        SR_STRING_ENGLISH
        SR_STRING_JAPANESE
    End Enum

    Public Enum SR_PRINT
        SR_PRINT_BUFFER_NULL
        SR_PRINT_BUFFER_1
        SR_PRINT_BUFFER_2
        SR_PRINT_BUFFER_3
    End Enum

    Public Const SR_PRINT_MODE_AFTER_FEED = 1
    Public Const SR_PRINT_MODE_FEED_AND_PRINT = 2

    Public Const SR_PRINT_BUFFER_LENGTH_MAX = 42
    Public Const SR_PRINT_ANGLE_0 = 1
    Public Const SR_PRINT_ANGLE_180 = 2

    ''' <summary>
    ''' Type codes are one-character Strings: "@" for unknown, then "a" through "h". Passing one as
    ''' a Char-typed cBcType argument needs an explicit conversion such as CChar when Option Strict
    ''' is on.
    ''' </summary>
    Public Const SR_BARCODE_NUMBER_MAX = 10
    Public Const SR_BARCODE_TYPE_UNKNOWN = "@"
    Public Const SR_BARCODE_TYPE_CODE39 = "a"
    Public Const SR_BARCODE_TYPE_ITF = "b"
    Public Const SR_BARCODE_TYPE_NW7 = "c"
    Public Const SR_BARCODE_TYPE_JAN_EAN_UPC = "d"
    Public Const SR_BARCODE_TYPE_CODE128 = "e"
    Public Const SR_BARCODE_TYPE_INDUSTRIAL2OF5 = "f"
    Public Const SR_BARCODE_TYPE_COOP2OF5 = "g"
    Public Const SR_BARCODE_TYPE_CODE93 = "h"
    Public Const SR_BARCODE_READ_INITIAL = &H80000000

    Public Enum SR_BUZZER
        SR_BUZZER_TONE_A = 1
        SR_BUZZER_TONE_B
        SR_BUZZER_TONE_C
    End Enum

    ''' <summary>
    ''' Each symbology has its own bit, so several combine with Or; for example, CODE39 Or CODE128
    ''' gives &amp;H11. They follow the same order as the letter codes, from "a" at bit 0 to "h" at
    ''' bit 7. All values are positive, so their Or converts to UInteger without overflow.
    ''' </summary>
    Public Const SR_BARCODE_READ_CODE39 = &H1
    Public Const SR_BARCODE_READ_ITF = &H2
    Public Const SR_BARCODE_READ_NW7 = &H4
    Public Const SR_BARCODE_READ_JAN_EAN_UPC = &H8
    Public Const SR_BARCODE_READ_CODE128 = &H10
    Public Const SR_BARCODE_READ_INDUSTRIAL2OF5 = &H20
    Public Const SR_BARCODE_READ_COOP2OF5 = &H40
    Public Const SR_BARCODE_READ_CODE93 = &H80

    ''' <summary>
    ''' This is the Integer -1 with all bits set, so it overlaps both option nibbles and is not a
    ''' combination of the option flags.
    ''' </summary>
    Public Const SR_BARCODE_OPT_INITIAL = &HFFFFFFFF

    ''' <summary>
    ''' Options occupy two nibbles: bits 0 to 3 for the digit setting and bits 4 to 7 for the code
    ''' setting. Take one flag from each and Or them, for example UPC_13DIGIT Or UPC_ADD_CODE =
    ''' &amp;H22. Read each setting back with its mask.
    ''' </summary>
    Public Const SR_BARCODE_OPT_PARAM1_MASK = &HF
    Public Const SR_BARCODE_OPT_UPC_12DIGIT = &H1
    Public Const SR_BARCODE_OPT_UPC_13DIGIT = &H2

    Public Const SR_BARCODE_OPT_PARAM2_MASK = &HF0
    Public Const SR_BARCODE_OPT_UPC_NO_CODE = &H10
    Public Const SR_BARCODE_OPT_UPC_ADD_CODE = &H20

    ''' <summary>
    ''' Values run from MAIN 1 to SELECT_ON_NEXT 4, so no member is 0.
    ''' </summary>
    Public Enum SR_EJECT
        SR_EJECT_MAIN = 1
        SR_EJECT_SELECT
        SR_EJECT_MAIN_ON_NEXT
        SR_EJECT_SELECT_ON_NEXT

    End Enum

    ''' <summary>
    ''' VB structures default to sequential layout, so the three Int32 fields form a 12-byte block
    ''' in declaration order. OMR_GetMarks fills this block through its ByRef parameter, so
    ''' reordering or retyping the fields changes what the DLL sees.
    ''' </summary>
    Public Structure OMR_MARK_INFO
        Dim type As Int32
        Dim rows As Int32
        Dim columns As Int32

    End Structure

    ''' <summary>
    ''' The two Int32 fields form 8 bytes in sequential layout. The order of unread and read is part
    ''' of what the bar code area functions read and write.
    ''' </summary>
    Public Structure OMR_BARCODE_AREA
        Dim unread As Int32
        Dim read As Int32

    End Structure

    Public Declare Function OMR_SetNumberOfColumnsToRead Lib "OMRAPI.dll" _
        (ByVal iColumns As Int32) As Int32

    Public Declare Function OMR_GetNumberOfColumnsToRead Lib "OMRAPI.dll" _
        () As Int32

    Public Declare Function OMR_SetReadingMethod Lib "OMRAPI.dll" _
        (ByVal iControlType As Int32, ByVal iMultipleValue As Int32) As Int32
    ''' <summary>
    ''' Getters with ByRef Int32 parameters deliver their values through those arguments. The Int32
    ''' return value is separate from the values read.
    ''' </summary>
    Public Declare Function OMR_GetReadingMethod Lib "OMRAPI.dll" _
        (ByRef iControlType As Int32, ByRef iMultipleValue As Int32) As Int32

    Public Declare Function OMR_SetBackSensorUnit Lib "OMRAPI.dll" _
        (ByVal iDirective As Int32) As Int32

    Public Declare Function OMR_GetBackSensorUnit Lib "OMRAPI.dll" _
        () As Int32
    Public Declare Function OMR_SetSheetFeedMode Lib "OMRAPI.dll" _
        (ByVal iMode As Int32, ByVal iInsertTime As Int32) As Int32
    Public Declare Function OMR_GetSheetFeedMode Lib "OMRAPI.dll" _
        (ByRef iMode As Int32, ByRef iInsertTime As Int32) As Int32
    Public Declare Function OMR_SetSheetThickness Lib "OMRAPI.dll" _
        (ByVal iThickness As Int32) As Int32
    Public Declare Function OMR_GetSheetThickness Lib "OMRAPI.dll" _
        () As Int32

    ''' <summary>
    ''' dwConfigData is UInteger, so the Integer SR_WARN_* constants need conversion. All of them
    ''' are positive, including SR_WARN_INITIAL, so CUInt succeeds.
    ''' </summary>
    Public Declare Function OMR_SetWarningError Lib "OMRAPI.dll" _
        (ByVal dwConfigData As UInteger, ByVal iSkewCol As Int32, ByVal iSkewLevel As Int32) As Int32
    Public Declare Function OMR_GetWarningError Lib "OMRAPI.dll" _
        (ByRef dwConfigData As UInteger, ByRef iSkewCol As Int32, ByRef iSkewLevel As Int32) As Int32
    Public Declare Function OMR_SetPanelConfig Lib "OMRAPI.dll" _
        (ByVal iPanelEnable As Int32) As Int32
    Public Declare Function OMR_GetPanelConfig Lib "OMRAPI.dll" _
        () As Int32

    Public Declare Function OMR_SetBuzzerConfig Lib "OMRAPI.dll" _
        (ByVal iVolume As Int32, ByVal iTone As Int32) As Int32
    Public Declare Function OMR_GetBuzzerConfig Lib "OMRAPI.dll" _
        (ByRef iVolume As Int32, ByRef iTone As Int32) As Int32
    ''' <summary>
    ''' ByRef Byte hands the DLL the address of the byte given. Passing the first element of a byte
    ''' array exposes the array's storage from that element onward, while a lone Byte variable gives
    ''' room for only one byte.
    ''' </summary>
    Public Declare Function OMR_SetID Lib "OMRAPI.dll" _
        (ByRef pID As Byte) As Int32
    Public Declare Function OMR_GetID Lib "OMRAPI.dll" _
        (ByRef pID As Byte) As Int32

    Public Declare Function OMR_SetSleepTime Lib "OMRAPI.dll" _
        (ByVal iSleepTime As Int32, ByVal iStandbyTime As Int32) As Int32
    Public Declare Function OMR_GetSleepTime Lib "OMRAPI.dll" _
        (ByRef iSleepTime As Int32, ByRef iStandbyTime As Int32) As Int32

    Public Declare Function OMR_Reset Lib "OMRAPI.dll" () As Int32

    Public Declare Function OMR_FeedSheet Lib "OMRAPI.dll" () As Int32

    Public Declare Function OMR_MoveHopper Lib "OMRAPI.dll" _
        (ByVal iDirection As Int32) As Int32

    Public Declare Function OMR_EjectSheet Lib "OMRAPI.dll" _
        (ByVal iDirection As Int32) As Int32
    Public Declare Function OMR_InitialSetting Lib "OMRAPI.dll" () As Int32

    Public Declare Function OMR_CancelError Lib "OMRAPI.dll" () As UInteger
    ''' <summary>
    ''' MarkInfo is filled in place through its reference. MarkArray, like the other ByRef Byte
    ''' buffers, should be the first element of a byte array.
    ''' </summary>
    Public Declare Function OMR_GetMarks Lib "OMRAPI.dll" _
                (ByVal iPage As Int32, ByRef MarkInfo As OMR_MARK_INFO, ByRef MarkArray As Byte) As Int32

    ''' <summary>
    ''' These three return a full 32-bit word as UInteger. And with a positive Integer flag constant
    ''' widens both to Long, which leaves the tested low 32 bits unchanged.
    ''' </summary>
    Public Declare Function OMR_GetStatus Lib "OMRAPI.dll" () As UInteger
    Public Declare Function OMR_GetSensorInfo Lib "OMRAPI.dll" () As UInteger
    Public Declare Function OMR_GetDeviceInfo Lib "OMRAPI.dll" () As UInteger

    Public Declare Function OMR_GetMachineName Lib "OMRAPI.dll" _
        (ByRef pResult As Byte) As Int32
    Public Declare Function OMR_GetVersion Lib "OMRAPI.dll" _
        (ByVal iTarget As Int32, ByRef pResult As Byte) As Int32
    Public Declare Function OMR_SetPrinterUnit Lib "OMRAPI.dll" _
        (ByVal iDirective As Int32) As Int32
    Public Declare Function OMR_GetPrinterUnit Lib "OMRAPI.dll" _
        () As Int32

    Public Declare Function OMR_SetPrintOrder Lib "OMRAPI.dll" _
        (ByVal iFirst As Int32, ByVal iSecond As Int32, ByVal iThird As Int32) As Int32

    Public Declare Function OMR_GetPrintOrder Lib "OMRAPI.dll" _
        (ByRef iFirst As Int32, ByRef iSecond As Int32, ByRef iThird As Int32) As Int32
    Public Declare Function OMR_SetPrintMode Lib "OMRAPI.dll" _
        (ByVal iMode As Int32) As Int32
    Public Declare Function OMR_GetPrintMode Lib "OMRAPI.dll" _
        (ByRef piMode As Int32) As Int32
    ''' <summary>
    ''' The pair's types do not match: the setter takes a UInteger, while the getter writes an Int32
    ''' argument and returns UInteger. Convert explicitly when comparing a value that was set with
    ''' one read back.
    ''' </summary>
    Public Declare Function OMR_SetPrintPosition Lib "OMRAPI.dll" _
           (ByVal iPosition As UInteger) As Int32

    Public Declare Function OMR_GetPrintPosition Lib "OMRAPI.dll" _
        (ByRef iPosition As Int32) As UInteger

    Public Declare Function OMR_SetPrintAngle Lib "OMRAPI.dll" _
        (ByVal dwAngle As UInteger) As Int32

    Public Declare Function OMR_GetPrintAngle Lib "OMRAPI.dll" _
        (ByRef dwAngle As UInteger) As UInteger

    Public Declare Function OMR_SetPrintFontSize Lib "OMRAPI.dll" _
        (ByVal iSize As Int32) As Int32

    Public Declare Function OMR_GetPrintFontSize Lib "OMRAPI.dll" _
        (ByRef iSize As Int32) As Int32

    Public Declare Function OMR_SetPrintFontPitch Lib "OMRAPI.dll" _
        (ByVal iPitch As Int32) As Int32

    Public Declare Function OMR_GetPrintFontPitch Lib "OMRAPI.dll" _
        (ByRef iPitch As Int32) As Int32

    Public Declare Function OMR_SetPrintString Lib "OMRAPI.dll" _
        (ByVal iBufDirec As Int32, ByVal pString As String) As Int32

    Public Declare Function OMR_GetPrintString Lib "OMRAPI.dll" _
        (ByVal iBufDirec As Int32, ByVal pString As String) As Int32

    Public Declare Function OMR_GetBarcodeInfo Lib "OMRAPI.dll" _
                                 (ByRef piReadCount As Int32, ByRef piSettingCount As Int32) As Int32

    ''' <summary>
    ''' pBcType and pBarcode both receive addresses, so pBarcode should be the first element of a
    ''' byte array. piDataLen comes back through its reference.
    ''' </summary>
    Public Declare Function OMR_GetBarcodeData Lib "OMRAPI.dll" _
    (ByVal iIndex As Int32, ByRef pBcType As Byte, ByRef piDataLen As Int32, ByRef pBarcode As Byte) As Int32

    Public Declare Function OMR_SetBarcodeReaderUnit Lib "OMRAPI.dll" _
        (ByVal iDirective As Int32) As Int32
    Public Declare Function OMR_GetBarcodeReaderUnit Lib "OMRAPI.dll" _
        () As Int32

    Public Declare Function OMR_SetBarCodeArea Lib "OMRAPI.dll" _
        (ByRef pAreaArray As OMR_BARCODE_AREA) As Int32
    Public Declare Function OMR_GetBarCodeArea Lib "OMRAPI.dll" _
        (ByRef pAreaArray As OMR_BARCODE_AREA) As Int32

    ''' <summary>
    ''' dwReadType is unsigned, so an Or of SR_BARCODE_READ_* bits passes after CUInt, which cannot
    ''' overflow because every bit is positive.
    ''' </summary>
    Public Declare Function OMR_SetBarCodeReadType Lib "OMRAPI.dll" _
        (ByVal dwReadType As UInteger) As Int32
    Public Declare Function OMR_GetBarCodeReadType Lib "OMRAPI.dll" _
        (ByRef pdwReadType As UInteger) As Int32

    ''' <summary>
    ''' cBcType is a Char, which this ANSI Declare sends as a single byte. The check-digit and
    ''' option getters below take the same Char parameter.
    ''' </summary>
    Public Declare Function OMR_SetBarCodeCheckDigit Lib "OMRAPI.dll" _
        (ByVal cBcType As Char, ByVal iCdType As Int32) As Int32
    Public Declare Function OMR_GetBarCodeCheckDigit Lib "OMRAPI.dll" _
        (ByVal cBcType As Char, ByRef iCdType As Int32) As Int32

    Public Declare Function OMR_SetBarCodeOption Lib "OMRAPI.dll" _
        (ByVal cBcType As Char, ByVal dwOption As UInteger) As Int32
    Public Declare Function OMR_GetBarCodeOption Lib "OMRAPI.dll" _
        (ByVal cBcType As Char, ByRef dwOption As UInteger) As Int32

End Module
