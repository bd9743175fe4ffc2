' Stand-in for the mark reader's API (the modules SkDvSr11000Api and SkDvSr3500ImgApi and the
' parameter types of SkDvSrSeriesPrm and SkDvSr11000Prm), outside code that cannot be had here.
' It is no device: SkDv_OpenSingle opens the folder named by SHEET_HOPPER, whose *.txt files are
' the sheets (their format is in README.md), and a thread of its own feeds them, one by one, to
' the registered per-sheet callback. Only what Form1 and Module1 use, in the forms they use it.
Imports System.Runtime.CompilerServices
Imports System.Threading
Imports Project1

Namespace Global.SkDvSrSeriesPrm

    Public Structure SK_DV_MARK_INFO
        Public iColumns As Integer
        Public iRows As Integer
    End Structure

    Public Structure SK_DV_DEVICE_INFO
        Public iHopperSheets As Integer
    End Structure

    Public Structure SK_DV_MARK_CONF
        Public iBackSideReading As Integer
    End Structure

    Public Structure SK_DV_IMAGE_FACE_CONF
        Public iEnable As Integer
        Public iColorType As Integer
        Public iEncoder As Integer
        Public iParam As Integer
        Public iRotate As Integer
        Public iResoMode As Integer
        Public iResolution As Integer
    End Structure

    Public Structure SK_DV_IMAGE_CONF_EX
        Public Face() As SK_DV_IMAGE_FACE_CONF
    End Structure

    Public Structure SK_DV_RECT
        Public left As Integer
        Public top As Integer
        Public right As Integer
        Public bottom As Integer
    End Structure

    Public Structure SK_DV_BCR_AREA
        Public dwEnableBcType As Integer
        Public iCheckDigit As Integer
        Public iOption As Integer
        Public rectFrect As SK_DV_RECT
    End Structure

    Public Structure SK_DV_OPT_BCR_CONF_EX
        Public iScanningSide As Integer
        Public iColorType As Integer
        Public iAreaNumber As Integer
        Public Area() As SK_DV_BCR_AREA
    End Structure

    Public Structure SK_DV_OPT_PRN_CONF
        Public iEnable As Integer
    End Structure

End Namespace

Namespace Global.SkDvSr11000Prm

    Public Structure SK_DV_REQ_PRINT_EJECT
        Public iPrint As Integer
        Public iReject As Integer
        Public iStop As Integer
    End Structure

    Public Structure SK_SHEET_RESULT
        Public DvStatus As Integer
        Public iFinish As Integer
    End Structure

    Public Structure SK_CONT_FEED_RESULT
        Public DvStatus As Integer
        Public iResult As Integer
    End Structure

End Namespace

Namespace Global

    Public Module SkDvSr3500ImgApi

        Public Enum COLOR_TYPE_11000
            COLOR_TYPE_11000_COLOR = 1
        End Enum

        Public Enum ENCODER_TYPE_3500
            _ENCODER_TYPE_3500_JPEG = 1
        End Enum

        Public Enum ROTATE_TYPE_11000
            ROTATE_TYPE_11000_NONE = 0
        End Enum

        Public Enum FACE_TYPE_11000
            FACE_TYPE_11000_BOTH_SIDES = 2
        End Enum

    End Module

    Public Module SkDvSr11000Api

        Public Delegate Sub FN_SK_DV_CONTFEED_CALLBACK(ByVal iSheetNumber As Integer, _
                                                      ByRef PrintEject As SkDvSr11000Prm.SK_DV_REQ_PRINT_EJECT, _
                                                      ByVal lpParameter As Integer)

        ' The device status of a run that ended because the hopper ran out of sheets.
        Private Const STS_HOPPER_EMPTY As Integer = &H20028880
        Private Const DEVICE_HANDLE As Integer = 1
        Private Const FEED_TIME_MS As Integer = 200
        Private Const MARK_PIXELS As Integer = 16

        ' One sheet read from its file: its rows of marks per side, its barcodes and, once fed,
        ' its result.
        Private Class Sheet
            Public Number As Integer
            Public Name As String
            Public Rows() As List(Of Byte()) = {New List(Of Byte()), New List(Of Byte())}
            Public Columns(1) As Integer
            Public BcTypes As New List(Of Byte)
            Public BcTexts As New List(Of Byte())
            Public Result As SkDvSr11000Prm.SK_SHEET_RESULT

            Public Sub New(ByVal szPath As String, ByVal iNumber As Integer)
                Number = iNumber
                Name = IO.Path.GetFileName(szPath)
                For Each line As String In IO.File.ReadAllLines(szPath)
                    If line.Length < 2 OrElse line(1) <> " "c Then Continue For
                    If line(0) = "F"c OrElse line(0) = "B"c Then
                        Dim side As Integer = If(line(0) = "F"c, 0, 1)
                        Dim row() As Byte = Array.ConvertAll(line.Substring(2).Split(New Char() {","c}, StringSplitOptions.RemoveEmptyEntries), Function(v) CByte(v))
                        Rows(side).Add(row)
                        Columns(side) = Math.Max(Columns(side), row.Length)
                    ElseIf line(0) = "C"c AndAlso line.Length > 3 AndAlso line(3) = ","c Then
                        BcTypes.Add(CByte(AscW(line(2))))
                        BcTexts.Add(System.Text.Encoding.UTF8.GetBytes(line.Substring(4)))
                    End If
                Next
            End Sub
        End Class

        Private ReadOnly gate As New Object
        Private opened As Boolean
        Private sheetFiles() As String
        Private markConf As SkDvSrSeriesPrm.SK_DV_MARK_CONF
        Private imageConf As New SkDvSrSeriesPrm.SK_DV_IMAGE_CONF_EX With {.Face = New SkDvSrSeriesPrm.SK_DV_IMAGE_FACE_CONF(1) {}}
        Private bcrConf As New SkDvSrSeriesPrm.SK_DV_OPT_BCR_CONF_EX With {.Area = New SkDvSrSeriesPrm.SK_DV_BCR_AREA(3) {}}
        Private printerConf As SkDvSrSeriesPrm.SK_DV_OPT_PRN_CONF
        Private printString As String = ""
        Private callback As FN_SK_DV_CONTFEED_CALLBACK
        Private callbackParameter As Integer
        Private feeder As Thread
        Private running As Boolean
        Private cancelRequested As Boolean
        Private feedResult As SkDvSr11000Prm.SK_CONT_FEED_RESULT
        Private ReadOnly doneData As New Queue(Of Sheet)
        Private feeding As Sheet      ' the sheet in the feeder now, read by the *_Now calls
        Private prepared As Sheet     ' the done data taken by SkDv_PrepareContData

        Private Function IsOpen(ByVal hDev As Integer) As Boolean
            Return opened AndAlso hDev = DEVICE_HANDLE
        End Function

        Public Function SkDv_OpenSingle(ByRef hDev As Integer) As Integer
            Dim folder As String = Environment.GetEnvironmentVariable("SHEET_HOPPER")
            If String.IsNullOrEmpty(folder) OrElse Not IO.Directory.Exists(folder) Then
                hDev = 0
                Return SKIO_STS_NONE_DEVICE
            End If
            sheetFiles = IO.Directory.GetFiles(folder, "*.txt")
            Array.Sort(sheetFiles, StringComparer.Ordinal)
            doneData.Clear()
            prepared = Nothing
            opened = True
            hDev = DEVICE_HANDLE
            Return SKIO_STS_SUCCESS
        End Function

        Public Function SkDv_Close(ByVal hDev As Integer) As Integer
            If Not IsOpen(hDev) Then Return SKIO_STS_HANDLE_ERR
            cancelRequested = True
            If feeder IsNot Nothing Then feeder.Join()
            opened = False
            Return SKIO_STS_SUCCESS
        End Function

        Public Function SkDv_ReqInit(ByVal hDev As Integer) As Integer
            Return If(IsOpen(hDev), SKIO_STS_SUCCESS, SKIO_STS_HANDLE_ERR)
        End Function

        Public Function SkDv_GetInfo(ByVal hDev As Integer, ByRef Info As SkDvSrSeriesPrm.SK_DV_DEVICE_INFO) As Integer
            If Not IsOpen(hDev) Then Return SKIO_STS_HANDLE_ERR
            Info.iHopperSheets = sheetFiles.Length
            Return SKIO_STS_SUCCESS
        End Function

        Public Function SkDv_GetMarkConf(ByVal hDev As Integer, ByRef conf As SkDvSrSeriesPrm.SK_DV_MARK_CONF) As Integer
            If Not IsOpen(hDev) Then Return SKIO_STS_HANDLE_ERR
            conf = markConf
            Return SKIO_STS_SUCCESS
        End Function

        Public Function SkDv_SetMarkConf(ByVal hDev As Integer, ByRef conf As SkDvSrSeriesPrm.SK_DV_MARK_CONF) As Integer
            If Not IsOpen(hDev) Then Return SKIO_STS_HANDLE_ERR
            markConf = conf
            Return SKIO_STS_SUCCESS
        End Function

        Public Function SkDv_GetImageConfEx(ByVal hDev As Integer, ByRef conf As SkDvSrSeriesPrm.SK_DV_IMAGE_CONF_EX) As Integer
            If Not IsOpen(hDev) Then Return SKIO_STS_HANDLE_ERR
            conf.Face = CType(imageConf.Face.Clone(), SkDvSrSeriesPrm.SK_DV_IMAGE_FACE_CONF())
            Return SKIO_STS_SUCCESS
        End Function

        Public Function SkDv_SetImageConfEx(ByVal hDev As Integer, ByRef conf As SkDvSrSeriesPrm.SK_DV_IMAGE_CONF_EX) As Integer
            If Not IsOpen(hDev) Then Return SKIO_STS_HANDLE_ERR
            imageConf.Face = CType(conf.Face.Clone(), SkDvSrSeriesPrm.SK_DV_IMAGE_FACE_CONF())
            Return SKIO_STS_SUCCESS
        End Function

        Public Function SkDv_GetBcrConfEx(ByVal hDev As Integer, ByRef conf As SkDvSrSeriesPrm.SK_DV_OPT_BCR_CONF_EX) As Integer
            If Not IsOpen(hDev) Then Return SKIO_STS_HANDLE_ERR
            conf = bcrConf
            conf.Area = CType(bcrConf.Area.Clone(), SkDvSrSeriesPrm.SK_DV_BCR_AREA())
            Return SKIO_STS_SUCCESS
        End Function

        Public Function SkDv_SetBcrConfEx(ByVal hDev As Integer, ByRef conf As SkDvSrSeriesPrm.SK_DV_OPT_BCR_CONF_EX) As Integer
            If Not IsOpen(hDev) Then Return SKIO_STS_HANDLE_ERR
            bcrConf = conf
            bcrConf.Area = CType(conf.Area.Clone(), SkDvSrSeriesPrm.SK_DV_BCR_AREA())
            Return SKIO_STS_SUCCESS
        End Function

        Public Function SkDv_GetPrinterConf(ByVal hDev As Integer, ByRef conf As SkDvSrSeriesPrm.SK_DV_OPT_PRN_CONF) As Integer
            If Not IsOpen(hDev) Then Return SKIO_STS_HANDLE_ERR
            conf = printerConf
            Return SKIO_STS_SUCCESS
        End Function

        Public Function SkDv_SetPrinterConf(ByVal hDev As Integer, ByRef conf As SkDvSrSeriesPrm.SK_DV_OPT_PRN_CONF) As Integer
            If Not IsOpen(hDev) Then Return SKIO_STS_HANDLE_ERR
            printerConf = conf
            Return SKIO_STS_SUCCESS
        End Function

        Public Function SkDv_ReqPrintString(ByVal hDev As Integer, ByVal szString As String) As Integer
            If Not IsOpen(hDev) Then Return SKIO_STS_HANDLE_ERR
            printString = szString
            Return SKIO_STS_SUCCESS
        End Function

        Public Function SkDv_RegistPrintEjectCallback(ByVal hDev As Integer, ByVal lpCallback As FN_SK_DV_CONTFEED_CALLBACK, ByVal lpParameter As Integer) As Integer
            If Not IsOpen(hDev) Then Return SKIO_STS_HANDLE_ERR
            callback = lpCallback
            callbackParameter = lpParameter
            Return SKIO_STS_SUCCESS
        End Function

        ' Starts feeding the hopper's sheets on a thread of the stand-in.
        Public Function SkDv_ReqContFeedSheet(ByVal hDev As Integer, ByVal iMode As Integer, ByVal iParam As Integer) As Integer
            If Not IsOpen(hDev) Then Return SKIO_STS_HANDLE_ERR
            If sheetFiles.Length = 0 Then Return STS_HOPPER_EMPTY
            cancelRequested = False
            running = True
            feeder = New Thread(AddressOf Feed) With {.IsBackground = True}
            feeder.Start()
            Return SKIO_STS_SUCCESS
        End Function

        ' Per sheet: the callback decides, the sheet is printed and ejected, and its done data is
        ' queued. A stop, a cancel or the last sheet ends the run with that sheet.
        Private Sub Feed()
            Dim iNumber As Integer = 0
            Do
                iNumber += 1
                Dim sheet As New Sheet(sheetFiles(iNumber - 1), iNumber)
                feeding = sheet
                Dim request As New SkDvSr11000Prm.SK_DV_REQ_PRINT_EJECT
                If callback IsNot Nothing Then callback(iNumber, request, callbackParameter)
                If request.iPrint <> 0 AndAlso printerConf.iEnable <> 0 Then
                    Console.WriteLine("print sheet {0} ({1}): {2}", iNumber, sheet.Name, printString)
                End If
                If request.iReject <> 0 Then Console.WriteLine("reject sheet {0} ({1})", iNumber, sheet.Name)
                Thread.Sleep(FEED_TIME_MS)
                SyncLock gate
                    If cancelRequested OrElse request.iStop <> 0 OrElse iNumber = sheetFiles.Length Then
                        sheet.Result.iFinish = 1
                        feedResult = New SkDvSr11000Prm.SK_CONT_FEED_RESULT
                        If cancelRequested Then
                            feedResult.iResult = 3
                        ElseIf request.iStop = 0 Then
                            feedResult.DvStatus = STS_HOPPER_EMPTY
                        End If
                        running = False
                    End If
                    doneData.Enqueue(sheet)
                End SyncLock
            Loop While running
        End Sub

        Public Function SkDv_ReqContFeed_Cancel(ByVal hDev As Integer) As Integer
            If Not IsOpen(hDev) Then Return SKIO_STS_HANDLE_ERR
            cancelRequested = True
            Return SKIO_STS_SUCCESS
        End Function

        Public Function SkDv_IsContFeedRunning(ByVal hDev As Integer) As Integer
            Return If(IsOpen(hDev) AndAlso running, -1, 0)
        End Function

        Public Function SkDv_ExistDoneData(ByVal hDev As Integer) As Integer
            SyncLock gate
                Return If(IsOpen(hDev) AndAlso doneData.Count > 0, 1, 0)
            End SyncLock
        End Function

        Public Function SkDv_IsContFeedDataFinished(ByVal hDev As Integer) As Integer
            SyncLock gate
                Return If(IsOpen(hDev) AndAlso Not running AndAlso doneData.Count = 0, 1, 0)
            End SyncLock
        End Function

        Public Function SkDv_PrepareContData(ByVal hDev As Integer) As Integer
            If Not IsOpen(hDev) Then Return SKIO_STS_HANDLE_ERR
            SyncLock gate
                If doneData.Count = 0 Then Return SKIO_STS_EXECUTE_ERR
                prepared = doneData.Dequeue()
            End SyncLock
            Return SKIO_STS_SUCCESS
        End Function

        Public Function SkDv_GetContDataNumber(ByVal hDev As Integer) As Integer
            Return If(IsOpen(hDev) AndAlso prepared IsNot Nothing, prepared.Number, 0)
        End Function

        ' Copies one side's marks row by row, one byte a mark, never past iSize bytes.
        Private Function CopyMarks(ByVal sheet As Sheet, ByVal iSide As Integer, ByRef MarkInfo As SkDvSrSeriesPrm.SK_DV_MARK_INFO, ByRef pMarkData As Byte, ByVal iSize As Integer) As Integer
            If sheet Is Nothing OrElse iSide < 0 OrElse iSide > 1 OrElse sheet.Columns(iSide) = 0 Then Return 0
            Dim columns As Integer = sheet.Columns(iSide)
            Dim rows As Integer = Math.Min(sheet.Rows(iSide).Count, iSize \ columns)
            Dim data(rows * columns) As Byte
            For r As Integer = 0 To rows - 1
                sheet.Rows(iSide)(r).CopyTo(data, r * columns)
            Next
            Unsafe.CopyBlock(pMarkData, data(0), CUInt(rows * columns))
            MarkInfo.iColumns = columns
            MarkInfo.iRows = rows
            Return 1
        End Function

        Private Function CopyBarcode(ByVal sheet As Sheet, ByVal iIndex As Integer, ByRef pType As Byte, ByRef pData As Byte, ByRef iSize As Integer) As Integer
            If sheet Is Nothing OrElse iIndex < 1 OrElse iIndex > sheet.BcTexts.Count Then Return 0
            Dim text() As Byte = sheet.BcTexts(iIndex - 1)
            iSize = Math.Min(iSize, text.Length)
            If iSize > 0 Then Unsafe.CopyBlock(pData, text(0), CUInt(iSize))
            pType = sheet.BcTypes(iIndex - 1)
            Return 1
        End Function

        Public Function SkDv_GetContDataMarks(ByVal hDev As Integer, ByVal iSide As Integer, ByRef MarkInfo As SkDvSrSeriesPrm.SK_DV_MARK_INFO, ByRef pMarkData As Byte, ByVal iSize As Integer) As Integer
            Return If(IsOpen(hDev), CopyMarks(prepared, iSide, MarkInfo, pMarkData, iSize), 0)
        End Function

        Public Function SkDv_GetContDataMarks_Now(ByVal hDev As Integer, ByVal iSide As Integer, ByRef MarkInfo As SkDvSrSeriesPrm.SK_DV_MARK_INFO, ByRef pMarkData As Byte, ByVal iSize As Integer) As Integer
            Return If(IsOpen(hDev), CopyMarks(feeding, iSide, MarkInfo, pMarkData, iSize), 0)
        End Function

        Public Function SkDv_GetContDataBarcodesCount(ByVal hDev As Integer, ByRef iCount As Integer) As Integer
            If Not IsOpen(hDev) OrElse prepared Is Nothing Then Return 0
            iCount = prepared.BcTexts.Count
            Return 1
        End Function

        Public Function SkDv_GetContDataBarcodesCount_Now(ByVal hDev As Integer, ByRef iCount As Integer) As Integer
            If Not IsOpen(hDev) OrElse feeding Is Nothing Then Return 0
            iCount = feeding.BcTexts.Count
            Return 1
        End Function

        Public Function SkDv_GetContDataBarcodesData(ByVal hDev As Integer, ByVal iIndex As Integer, ByRef pType As Byte, ByRef pData As Byte, ByRef iSize As Integer) As Integer
            Return If(IsOpen(hDev), CopyBarcode(prepared, iIndex, pType, pData, iSize), 0)
        End Function

        Public Function SkDv_GetContDataBarcodesData_Now(ByVal hDev As Integer, ByVal iIndex As Integer, ByRef pType As Byte, ByRef pData As Byte, ByRef iSize As Integer) As Integer
            Return If(IsOpen(hDev), CopyBarcode(feeding, iIndex, pType, pData, iSize), 0)
        End Function

        ' Draws the side's marks, darker for a higher level, and saves the picture as a JPEG.
        Public Function SkDv_SaveContJpegImage(ByVal hDev As Integer, ByVal iSide As Integer, ByVal szFile As String) As Integer
            If Not IsOpen(hDev) Then Return SKIO_STS_HANDLE_ERR
            If prepared Is Nothing OrElse iSide < 0 OrElse iSide > 1 OrElse prepared.Columns(iSide) = 0 Then Return SKIO_STS_PARAM_ERR
            Dim rows As List(Of Byte()) = prepared.Rows(iSide)
            Using image As New Bitmap(prepared.Columns(iSide) * MARK_PIXELS, rows.Count * MARK_PIXELS), g As Graphics = Graphics.FromImage(image)
                g.Clear(Color.White)
                For r As Integer = 0 To rows.Count - 1
                    For c As Integer = 0 To rows(r).Length - 1
                        Dim gray As Integer = 255 - Math.Min(CInt(rows(r)(c)), 15) * 17
                        Using brush As New SolidBrush(Color.FromArgb(gray, gray, gray))
                            g.FillEllipse(brush, c * MARK_PIXELS + 2, r * MARK_PIXELS + 2, MARK_PIXELS - 4, MARK_PIXELS - 4)
                        End Using
                    Next
                Next
                Using file As New IO.FileStream(szFile, IO.FileMode.Create)
                    image.Save(file, Imaging.ImageFormat.Jpeg)
                End Using
            End Using
            Return SKIO_STS_SUCCESS
        End Function

        Public Function SkDv_GetContDataSheetResult(ByVal hDev As Integer, ByRef pResult As SkDvSr11000Prm.SK_SHEET_RESULT) As Integer
            If Not IsOpen(hDev) OrElse prepared Is Nothing Then Return 0
            pResult = prepared.Result
            Return 1
        End Function

        Public Function SkDv_GetContFeedResult(ByVal hDev As Integer, ByRef pResult As SkDvSr11000Prm.SK_CONT_FEED_RESULT) As Integer
            SyncLock gate
                If Not IsOpen(hDev) OrElse running Then Return 0
                pResult = feedResult
            End SyncLock
            Return 1
        End Function

    End Module

End Namespace
