' Runs one continuous sheet feed on a device and saves what it reads about each sheet. The Run
' button opens the device and fills in its mark, image, barcode and printer settings. It then
' registers the per-sheet callback from Module1, requests the feed and starts a BackgroundWorker.
' The worker calls ProcContFeedData over and over until that function returns True. Each call
' moves a static step counter forward, writes CSV, text and JPEG files named by sheet number into
' the application folder, and reports progress to the labels. The shared handle hSkDevice is zero
' whenever no device is open: form closing is refused while it is nonzero, and the worker closes
' the device and resets it before reporting -1.
Option Explicit On

Imports System.Threading
Imports System.ComponentModel
Imports SkDvSr3500ImgApi
Imports SkDvSr11000Api

Friend Class Form1
    Inherits System.Windows.Forms.Form

    ''' <summary>
    ''' Kept in a field so that the same delegate instance passed to SkDv_RegistPrintEjectCallback
    ''' stays referenced for as long as the form exists.
    ''' </summary>
    Dim CallBack As New SkDvSr11000Api.FN_SK_DV_CONTFEED_CALLBACK(AddressOf ContFeed_Callback)

#Region " Form1_Load "
    ''' <summary>
    ''' Cancel, FormClosing and the worker all read a zero handle as meaning that no device is open.
    ''' </summary>
    Private Sub Form1_Load(ByVal eventSender As System.Object, ByVal eventArgs As System.EventArgs) Handles MyBase.Load

        'Initialize  device
        hSkDevice = 0

    End Sub
#End Region
#Region " Form1_FormClosing "
    ''' <summary>
    ''' Closing is blocked while a device handle is open. It becomes possible again once the worker,
    ''' or the failure path in RunContFeed, sets hSkDevice back to 0.
    ''' </summary>
    Private Sub Form1_FormClosing(ByVal eventSender As System.Object, ByVal eventArgs As System.Windows.Forms.FormClosingEventArgs) Handles MyBase.FormClosing
        Dim Cancel As Boolean = eventArgs.Cancel
        Dim UnloadMode As System.Windows.Forms.CloseReason = eventArgs.CloseReason

        If (0 <> hSkDevice) Then
            Cancel = True
        End If
        eventArgs.Cancel = Cancel

    End Sub
#End Region
#Region " Command_RunContFeed_Click "
    ''' <summary>
    ''' The Run button stays disabled until the worker reports -1 at the end of the feed.
    ''' </summary>
    Private Sub Command_RunContFeed_Click(ByVal eventSender As System.Object, ByVal eventArgs As System.EventArgs) Handles Command_RunContFeed.Click

        Command_RunContFeed.Enabled = False
        Command_Cancel.Enabled = True
        Label_Status.Text = "ContFeed"
        Label_FeedCount.Text = "0"

        'Run Continuous feed
        RunContFeed()

    End Sub
#End Region
#Region " Command_Cancel_Click "
    ''' <summary>
    ''' This only asks the device to stop. The worker keeps draining data until the device reports
    ''' the feed as finished, and then it closes the handle.
    ''' </summary>
    Private Sub Command_Cancel_Click(ByVal eventSender As System.Object, ByVal eventArgs As System.EventArgs) Handles Command_Cancel.Click

        ' Under the form's lock, so the worker cannot close the device between the check and the cancel.
        SyncLock Me
            'Is the device open?
            If (0 <> hSkDevice) Then

                'Cancel the continuous feed
                SkDv_ReqContFeed_Cancel(hSkDevice)

            End If
        End SyncLock

    End Sub
#End Region
#Region " Form1用関数 "

    'Run Continuous feed
    Private Sub RunContFeed()

        ' From here on, any nonzero status stores the name of the failing call in szName and jumps
        ' to CLOSE_DEV.
        Dim szName As String = ""
        Dim lStatus As Integer

        'Open the device
        lStatus = SkDv_OpenSingle(hSkDevice)
        If (0 <> lStatus) Then

            szName = "SkDv_OpenSingle" : GoTo CLOSE_DEV
        End If

        'Initialize the device
        lStatus = SkDv_ReqInit(hSkDevice)
        If (0 <> lStatus) Then

            szName = "SkDv_ReqInit" : GoTo CLOSE_DEV
        End If

        'Get the device information
        Dim Info As SkDvSrSeriesPrm.SK_DV_DEVICE_INFO
        Info = New SkDvSrSeriesPrm.SK_DV_DEVICE_INFO
        lStatus = SkDv_GetInfo(hSkDevice, Info)
        If (0 <> lStatus) Then

            szName = "SkDv_GetInfo" : GoTo CLOSE_DEV
        End If


        'Marking Configuration
        Dim markConf As SkDvSrSeriesPrm.SK_DV_MARK_CONF
        ' Each configuration step reads the current settings, changes a few fields and writes the
        ' struct back, so the fields not changed here keep the values read from the device.
        lStatus = SkDv_GetMarkConf(hSkDevice, markConf)
        If (0 <> lStatus) Then : szName = "SkDv_GetMarkConf" : GoTo CLOSE_DEV
        End If
        markConf.iBackSideReading = 0
        lStatus = SkDv_SetMarkConf(hSkDevice, markConf)
        If (0 <> lStatus) Then : szName = "SkDv_SetMarkConf" : GoTo CLOSE_DEV
        End If

        'Image Configuration
        Dim ImageConf3500 As SkDvSrSeriesPrm.SK_DV_IMAGE_CONF_EX
        ImageConf3500 = New SkDvSrSeriesPrm.SK_DV_IMAGE_CONF_EX
        Dim i As Integer

        lStatus = SkDv_GetImageConfEx(hSkDevice, ImageConf3500)
        If (0 <> lStatus) Then
            szName = "SkDv_GetImageConfEx"
            GoTo CLOSE_DEV
        End If
        ' Index 0 and index 1 are the two faces, front and back, matching Side 0 and 1 in
        ' ProcContFeedData. Both get the same color JPEG settings.
        For i = 0 To 1

            ImageConf3500.Face(i).iEnable = 1
            ImageConf3500.Face(i).iColorType = SkDvSr3500ImgApi.COLOR_TYPE_11000.COLOR_TYPE_11000_COLOR
            ImageConf3500.Face(i).iEncoder = SkDvSr3500ImgApi.ENCODER_TYPE_3500._ENCODER_TYPE_3500_JPEG
            ImageConf3500.Face(i).iParam = 85
            ImageConf3500.Face(i).iRotate = SkDvSr3500ImgApi.ROTATE_TYPE_11000.ROTATE_TYPE_11000_NONE
            ImageConf3500.Face(i).iResoMode = 1
            ImageConf3500.Face(i).iResolution = 300

        Next i

        lStatus = SkDv_SetImageConfEx(hSkDevice, ImageConf3500)
        If (0 <> lStatus) Then : szName = "SkDv_SetImageConfEx" : GoTo CLOSE_DEV
        End If

        'Barcode Configuration
        Dim bcrConf As SkDvSrSeriesPrm.SK_DV_OPT_BCR_CONF_EX
        bcrConf = New SkDvSrSeriesPrm.SK_DV_OPT_BCR_CONF_EX
        lStatus = SkDv_GetBcrConfEx(hSkDevice, bcrConf)
        If (0 <> lStatus) Then : szName = "SkDv_GetBcrConfEx" : GoTo CLOSE_DEV
        End If

        bcrConf.iScanningSide = SkDvSr3500ImgApi.FACE_TYPE_11000.FACE_TYPE_11000_BOTH_SIDES
        bcrConf.iColorType = SkDvSr3500ImgApi.COLOR_TYPE_11000.COLOR_TYPE_11000_COLOR
        ' There is a single barcode area. Its rectangle runs from (450,120) to (860,530), which is
        ' 410 by 410 in the units the device uses.
        bcrConf.iAreaNumber = 1
        bcrConf.Area(0).dwEnableBcType = &H1000000                                  'Enable CODE3OF9 Barcode
        bcrConf.Area(0).iCheckDigit = 0                                             'Check digit(0 : Don't read check digit)
        bcrConf.Area(0).iOption = 0
        bcrConf.Area(0).rectFrect.left = 450
        bcrConf.Area(0).rectFrect.top = 120
        bcrConf.Area(0).rectFrect.right = 860
        bcrConf.Area(0).rectFrect.bottom = 530

        lStatus = SkDv_SetBcrConfEx(hSkDevice, bcrConf)
        If (0 <> lStatus) Then : szName = "SkDv_SetBcrConfEx" : GoTo CLOSE_DEV
        End If

        'Printer Configuration
        Dim printerConf As SkDvSrSeriesPrm.SK_DV_OPT_PRN_CONF
        printerConf = New SkDvSrSeriesPrm.SK_DV_OPT_PRN_CONF
        lStatus = SkDv_GetPrinterConf(hSkDevice, printerConf)
        If (0 <> lStatus) Then : szName = "SkDv_GetPrinterConf" : GoTo CLOSE_DEV
        End If

        ' The printer is enabled before SkDv_ReqPrintString queues the text.
        printerConf.iEnable = 1
        lStatus = SkDv_SetPrinterConf(hSkDevice, printerConf)
        If (0 <> lStatus) Then : szName = "SkDv_SetPrinterConf" : GoTo CLOSE_DEV
        End If

        lStatus = SkDv_ReqPrintString(hSkDevice, "ABCDEFG")
        If (0 <> lStatus) Then : szName = "SkDv_ReqPrintString" : GoTo CLOSE_DEV
        End If

        'Regist Print eject Callback function
        Dim eject As Integer = 0
        ' The value of eject, 0, is handed to ContFeed_Callback as lpParameter each time the
        ' callback runs.
        SkDv_RegistPrintEjectCallback(hSkDevice, CallBack, eject)

        'Request Feed
        lStatus = SkDv_ReqContFeedSheet(hSkDevice, _
                                        &HD00, _
                                        1)

        If (0 <> lStatus) Then : szName = "SkDv_ReqContFeedSheet" : GoTo CLOSE_DEV
        End If

        ' The worker starts only after the feed request succeeds. RunContFeed then returns and
        ' leaves the handle open for the worker.
        BackgroundWorker_ContFeedData.RunWorkerAsync()

        Return

' Only failed steps jump here. The code spins while SkDv_IsContFeedRunning returns -1, then closes
' the device and sets the handle to 0 so the form can close.
CLOSE_DEV:

        If (0 <> hSkDevice) Then
            While SkDv_IsContFeedRunning(hSkDevice) = -1
            End While
            Call SkDv_Close(hSkDevice)
            hSkDevice = 0
        End If

        ' Shows the failing status in hex, both in the label and in a message box titled with the
        ' name of the call that failed.
        If (0 <> lStatus) Then

            Label_Status.Text = "Status:0x" & Hex(lStatus)
            MsgBox("Status:0x" & Hex(lStatus), MsgBoxStyle.Critical, szName)

        End If
    End Sub

    'Report current Continuous feed status
    Private Sub BackgroundWorker_ContFeedData_ProgressChanged(ByVal sender As Object, _
                                                             ByVal e As System.ComponentModel.ProgressChangedEventArgs) _
        Handles BackgroundWorker_ContFeedData.ProgressChanged


        ' Case 1 reports without a state, so for that report progress is Nothing and the status
        ' label ends up with empty text.
        Dim progress As String = CStr(e.UserState)


        ' The percentage field carries the sheet number rather than a percent, and -1 is the end
        ' signal from DoWork. Str adds a leading space, so sheet 12 is shown as " 12".
        If (0 <= e.ProgressPercentage) Then

            Label_FeedCount.Text = Str(e.ProgressPercentage)
            Label_Status.Text = progress

        Else

            Command_Cancel.Enabled = False
            Command_RunContFeed.Enabled = True
        End If

    End Sub

    'Process continuous feed thread
    Private Sub BackgroundWorker_ContFeedData_DoWork(ByVal sender As Object, _
                                                     ByVal e As System.ComponentModel.DoWorkEventArgs) _
        Handles BackgroundWorker_ContFeedData.DoWork

        ' Each call does one step. The loop body is empty, so the worker polls without pausing.
        While (ProcContFeedData() = False)

        End While

        ' Closed on the worker thread after the last data is read, under the lock that Cancel takes.
        ' Resetting the handle lets the form close again.
        SyncLock Me
            If (0 <> hSkDevice) Then
                Call SkDv_Close(hSkDevice)
                hSkDevice = 0
            End If
        End SyncLock

        ' This is sent only after the handle has been zeroed, so the buttons are re-enabled at a
        ' point where the form can also close.
        BackgroundWorker_ContFeedData.ReportProgress(-1)

    End Sub

    'Process Continuous feed data
    Private Function ProcContFeedData() As Boolean

        ' Works as a step machine: 0 waits for done data, 1 prepares the sheet, 2 reads marks for
        ' each side, 3 counts barcodes, 4 reads each barcode, 5 saves each side's image, 6 reads
        ' the sheet result and 7 reads the final feed result. It returns True only in case 0 or
        ' case 7, once the device reports that the feed data is finished.
        ProcContFeedData = False

        ' These Static locals keep their values between calls and between runs. Process_seq goes
        ' back to 0 after case 7, so the next feed starts waiting again.
        Static Feed_sheet As Integer
        Static Process_seq As Integer
        Static Side As Integer
        Static Bc_count As Integer
        Static Bc_seq As Integer

        Dim szFile As String

        Select Case Process_seq

            Case 0

                ' The finished check comes first, so an ended feed stops the loop even when no
                ' done data arrives.
                If (0 <> SkDv_IsContFeedDataFinished(hSkDevice)) Then
                    ProcContFeedData = True
                    Return ProcContFeedData
                End If
                If (0 <> SkDv_ExistDoneData(hSkDevice)) Then
                    Process_seq = 1
                End If

            Case 1

                'Prepare current continuous feed data
                SkDv_PrepareContData(hSkDevice)

                'Get current continuous feed data number
                Feed_sheet = SkDv_GetContDataNumber(hSkDevice)
                ' Sends the sheet number alone. The status text follows later, in case 6.
                BackgroundWorker_ContFeedData.ReportProgress(Feed_sheet)

                'Mark
                Side = 0
                Process_seq = 2

            Case 2

                Dim szFile_csv As String
                Dim lMarkNum As Integer

                Dim MarkInfo As New SkDvSrSeriesPrm.SK_DV_MARK_INFO
                ' The upper bound 7440 gives 7441 bytes, while lMarkNum tells the call it may use
                ' 7440 of them.
                Dim pMarkData(7440) As Byte

                MarkInfo.iColumns = 0
                MarkInfo.iRows = 0
                lMarkNum = 7440
                'Get current continuous feed marks data
                If (1 = SkDv_GetContDataMarks(hSkDevice, Side, MarkInfo, pMarkData(0), lMarkNum)) Then
                    ' The sheet number is zero-padded and cut to three digits. Sheet 7 becomes
                    ' "0007", then "007MarkF.csv". Sheet 1234 becomes "234".
                    szFile_csv = My.Application.Info.DirectoryPath & "\" & Strings.Right("000" & Trim(CStr(Feed_sheet)), 3) & IIf(0 = Side, "MarkF", "MarkB") & ".csv"

                    'Saves to a file Continuous feed marks data
                    SaveMarkData(MarkInfo, pMarkData, szFile_csv)
                End If

                ' Case 2 runs twice, first for the front (Side 0) and then for the back (Side 1).
                If (0 = Side) Then
                    Side = 1
                Else
                    Process_seq = 3
                End If

            Case 3

                'Get current continuous feed Bc number
                Bc_count = 0
                ' Bc_count starts at 0, so if the call leaves it unchanged, the barcode step is
                ' skipped and processing goes straight to the images.
                SkDv_GetContDataBarcodesCount(hSkDevice, Bc_count)

                'Flash counter
                Bc_seq = 1
                If (0 = Bc_count) Then
                    Side = 0
                    Process_seq = 5
                Else
                    Side = 0
                    Process_seq = 4
                End If

            Case 4

                Dim pDataBcType As Byte = 0
                Dim pDataBarcode As Byte()
                ' Byte(288) holds 289 bytes, and lBarcodeSize passes 288 as the usable size.
                pDataBarcode = New Byte(288) {}

                Dim lBarcodeSize As Integer = 288

                If (1 = SkDv_GetContDataBarcodesData(hSkDevice, _
                                                     Bc_seq, _
                                                     pDataBcType, _
                                                     pDataBarcode(0), _
                                                     lBarcodeSize)) Then

                    ' Barcodes are numbered from 1. For example, the second barcode on sheet 5 is
                    ' saved as "005Bc2.txt".
                    szFile = My.Application.Info.DirectoryPath & "\" & Strings.Right("000" & Trim(CStr(Feed_sheet)), 3) & "Bc" & Trim(CStr(Bc_seq)) & ".txt"
                    SaveBcData(pDataBcType, pDataBarcode, lBarcodeSize, szFile)
                End If

                ' The index advances even when a read fails, so a failed barcode is skipped rather
                ' than retried.
                Bc_seq = Bc_seq + 1

                If (Bc_seq > Bc_count) Then
                    Side = 0
                    Process_seq = 5
                End If

            Case 5

                ' Saves the front as, for example, "007ImageF.jpg", then the back as
                ' "007ImageB.jpg".
                szFile = My.Application.Info.DirectoryPath & "\" & Strings.Right("000" & Trim(CStr(Feed_sheet)), 3) & IIf(0 = Side, "ImageF", "ImageB") & ".jpg"
                SkDv_SaveContJpegImage(hSkDevice, Side, szFile)

                If (0 = Side) Then
                    Side = 1
                Else
                    Process_seq = 6
                End If

            Case 6

                Dim pSheetResult As New SkDvSr11000Prm.SK_SHEET_RESULT
                ' If the result is not yet available, Process_seq stays at 6 and the read is
                ' retried on the next call.
                If (1 = SkDv_GetContDataSheetResult(hSkDevice, pSheetResult)) Then

                    BackgroundWorker_ContFeedData.ReportProgress(Feed_sheet, "Status:0x" & Hex(pSheetResult.DvStatus))

                    ' iFinish equal to 1 marks the last sheet of the feed and leads to case 7. Any
                    ' other value goes back to waiting for the next sheet.
                    If (1 <> pSheetResult.iFinish) Then
                        Process_seq = 0
                    Else
                        Process_seq = 7
                    End If

                End If

            Case 7


                Dim pCFeedResult As New SkDvSr11000Prm.SK_CONT_FEED_RESULT
                If (1 = SkDv_GetContFeedResult(hSkDevice, pCFeedResult)) Then
                    ' Whether or not the data is finished, the step goes back to 0. Case 0 then
                    ' repeats the finished check.
                    If (0 <> SkDv_IsContFeedDataFinished(hSkDevice)) Then
                        ProcContFeedData = True
                    End If

                    Process_seq = 0
                    Dim szMsg As String = ""
                    ' The mask clears the low seven bits. Any status that matches &H20028880 above
                    ' those bits shows "Hopper Empty" in a message box instead of the usual
                    ' progress report.
                    If (&H20028880 = (pCFeedResult.DvStatus And &HFFFFFF80)) Then
                        MessageBox.Show("Hopper Empty")
                    Else
                        Select Case pCFeedResult.iResult
                            Case 0
                                szMsg = "Success"
                            Case 1
                                szMsg = "Error"
                            Case 2
                                szMsg = "Window is NG"
                            Case 3
                                szMsg = "Cancel"
                            Case Else
                                szMsg = "Other"
                        End Select
                        BackgroundWorker_ContFeedData.ReportProgress(Feed_sheet, szMsg & "  Status:0x" & Hex(pCFeedResult.DvStatus))
                    End If
                End If

        End Select

        Return ProcContFeedData

    End Function

    'Save CSV file
    Private Sub SaveMarkData(ByRef pMarkInfo As SkDvSrSeriesPrm.SK_DV_MARK_INFO, _
                             ByRef pMarks As Byte(), _
                             ByRef szFilename As String)

        'File open
        Dim fileNum As Integer = FreeFile()
        ' Output mode creates the file, or overwrites an existing one, for each sheet and side.
        FileOpen(fileNum, szFilename, OpenMode.Output)

        'Side label
        Dim c As Integer
        ' The header row starts with an empty cell and then lists the columns. With 3 columns it
        ' reads ",1,2,3".
        For c = 0 To pMarkInfo.iColumns - 1
            ' Str puts a leading space before positive numbers, and Trim removes it.
            Print(fileNum, ("," & Trim(Str(c + 1))))
        Next
        Print(fileNum, vbCrLf)

        'Mark output
        Dim lCnt As Integer = 0
        Dim r As Integer
        ' Mark bytes are read in row-major order through lCnt. With 3 columns, row 2 starts at
        ' pMarks(3). This requires iRows times iColumns to fit in the buffer.
        For r = 0 To pMarkInfo.iRows - 1

            Print(fileNum, Trim(Str(r + 1)))

            For c = 0 To pMarkInfo.iColumns - 1
                Print(fileNum, ("," & Trim(Str(pMarks(lCnt)))))
                lCnt = lCnt + 1
            Next

            ' Print adds no line end of its own, so each row is ended explicitly.
            Print(fileNum, vbCrLf)

        Next

        'File close
        FileClose(fileNum)

    End Sub

    'Save Bc data file
    Private Sub SaveBcData(ByRef pcBcType As Byte, _
                           ByRef pszBarcode As Byte(), _
                           ByRef iDataLen As Integer, _
                           ByRef szFilename As String)

        'File open
        Dim fileNum As Integer = FreeFile()
        FileOpen(fileNum, szFilename, OpenMode.Output)

        ' The type byte is written as a single character followed by a comma. The whole buffer is
        ' then decoded as UTF-8, and only the first iDataLen characters are kept.
        Print(fileNum, Chr(pcBcType) & ",")
        'Bc data output
        Print(fileNum, Strings.Left(System.Text.Encoding.UTF8.GetString(pszBarcode), iDataLen))

        'File close
        FileClose(fileNum)

    End Sub

#End Region
End Class
