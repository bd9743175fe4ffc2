' A Windows Forms sample that drives an OMR sheet reader over USB: one click handler opens the
' device, reads its current settings and writes them back with a few overrides, optionally sets up
' the barcode reader and printer, then feeds sheets in a loop. For each sheet, the front marks,
' the back marks when the device reports a back sensor, and the barcodes are turned into CSV-style
' text by OutputMarkData and OutputBarcodeData. That text is shown in the rich text box and
' appended to a timestamped file whose name comes from GetFilePath and which SaveTextBuffer
' writes. Device failures are reported through ErrorMessage, and every exit from the handler after
' a successful open passes through the close at OPENDEVICE_ERROR.
Imports System.IO

Public Class OMRAPI_Sample

    ''' <summary>
    ''' Runs the whole session in one call: open, read the settings, write the settings, set up the
    ''' optional units, then loop one sheet at a time until the hopper empties or a call fails.
    ''' Every failure jumps or exits to OPENDEVICE_ERROR, so the device is closed on every path once
    ''' it has opened.
    ''' </summary>
    Private Sub B_MARK_ONLY_Click(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles B_MARK_ONLY.Click
        Dim dwStatus As OMR_STATUS              'ステータス

        Dim lColPerRead As Long
        Dim lReadingMethod As Long
        Dim lBackSensorUnit As Long
        Dim lSheetThickness As Long
        Dim lPanelConfig As Long
        Dim lMultipleValue As Long

        Dim lSkewCol As Long
        Dim lSkewLevel As Long
        Dim lBuzzerVolume As Long
        Dim lBuzzerTone As Long

        Dim bPrint As Boolean               'プリンタ印字フラグ
        Dim bReadBarCode As Boolean         'バーコード読込フラグ
        Dim bReturn As Boolean

        Dim dwDeviceInfo As UInteger  'デバイス情報
        Dim dwWarningError As UInteger

        Dim MarkInfo As New OMR_MARK_INFO
        ' OMR_GetID fills this buffer from its first element, and OMR_SetID later sends the same
        ' bytes back unchanged.
        Dim ID(SR_ID_LENGTH_MAX) As Byte

        ' One buffer shared by the front and back reads, so the back read overwrites the front
        ' data only after the front data has been turned into text.
        Dim MarkData(SR_COL_MAX * SR_ROW_MAX) As Byte          'マークデータ格納用配列

        Dim iCount As Integer
        Dim nAreaCount As Integer = 0               'バーコードエリア数
        Dim nReadCount As Integer = 0               'バーコード読込数
        Dim pnBcDataLen(SR_BARCODE_NUMBER_MAX) As Integer              'バーコードのデータ長
        Dim pszBcType(SR_BARCODE_NUMBER_MAX) As Byte                   'バーコードのデータタイプ
        ' Indexed as (barcode index, byte). OutputBarcodeData reads row i only up to
        ' pnBcDataLen(i) bytes.
        Dim pszBcData(64, 256) As Byte              'バーコードのデータバッファ
        ' Set to 1 only after the open succeeds, so a failed open skips OMR_CloseDevice at the
        ' end.
        Dim bOpenFg As Integer

        Dim Area(SR_BARCODE_NUMBER_MAX) As OMR_BARCODE_AREA                'バーコードエリア構造体
        Dim strTextBuffer As String                     'テキストバッファ
        Dim strFilePath As String
        Dim strTime As String

        'チェック項目をフラグにセットする
        bPrint = CHECK_PRINT.Checked
        bReadBarCode = CHECK_BARCODE.Checked

        'OMR機器をオープン
        dwStatus = OMR_OpenDeviceUSB
        If (dwStatus = OMR_STATUS.SR_SUCCESS) Then
            bOpenFg = 1
        Else
            ' The open reports its result as a status, but the message shows the last error code,
            ' as the other setup calls do.
            ErrorMessage("OMR_OpenDeviceUSB", OMR_GetLastError)
            GoTo OPENDEVICE_ERROR
        End If
        '初期化関数を実行
        bReturn = OMR_InitialSetting
        If Not bReturn Then
            ErrorMessage("OMR_InitialSetting", OMR_GetLastError)
            GoTo OPENDEVICE_ERROR
        End If


        '機器情報を取得
        dwDeviceInfo = OMR_GetDeviceInfo

        ' The all-ones value marks a failed read. On success, dwDeviceInfo is later masked to
        ' detect the barcode, printer/stacker and back sensor units.
        If &HFFFFFFFFUI = dwDeviceInfo Then
            ErrorMessage("OMR_GetDeviceInfo", OMR_GetLastError)
            GoTo OPENDEVICE_ERROR
        End If

        ' 現在情報取得
        lColPerRead = OMR_GetNumberOfColumnsToRead()
        ' A column count of zero is treated as the failure value for this getter.
        If 0 = lColPerRead Then
            ErrorMessage("OMR_GetNumberOfColumnsToRead", OMR_GetLastError)
            GoTo OPENDEVICE_ERROR
        End If
        bReturn = OMR_GetReadingMethod(lReadingMethod, lMultipleValue)
        If Not bReturn Then
            ErrorMessage("OMR_GetReadingMethod", OMR_GetLastError)
            GoTo OPENDEVICE_ERROR
        End If
        lSheetThickness = OMR_GetSheetThickness()
        ' For sheet thickness, -1 is the failure value, so zero is a valid thickness.
        If -1 = lSheetThickness Then
            ErrorMessage("OMR_GetSheetThickness", OMR_GetLastError)
            GoTo OPENDEVICE_ERROR
        End If
        bReturn = OMR_GetWarningError(dwWarningError, lSkewCol, lSkewLevel)
        If Not bReturn Then
            ErrorMessage("OMR_GetWarningError", OMR_GetLastError)
            GoTo OPENDEVICE_ERROR
        End If
        lPanelConfig = OMR_GetPanelConfig
        ' The panel config getter has no failure return value, so a nonzero last error is the only
        ' sign that it failed.
        If 0UL <> OMR_GetLastError Then
            ErrorMessage("OMR_GetPanelConfig", OMR_GetLastError)
            GoTo OPENDEVICE_ERROR
        End If
        bReturn = OMR_GetBuzzerConfig(lBuzzerVolume, lBuzzerTone)
        If Not bReturn Then
            ErrorMessage("OMR_GetBuzzerConfig", OMR_GetLastError)
            GoTo OPENDEVICE_ERROR
        End If
        bReturn = OMR_GetID(ID(0))                  'コマンド設定情報のID読込
        If Not bReturn Then
            ErrorMessage("OMR_GetID", OMR_GetLastError)
            GoTo OPENDEVICE_ERROR
        End If

        ' 機器設定
        bReturn = OMR_SetNumberOfColumnsToRead(lColPerRead)
        If Not bReturn Then
            ErrorMessage("OMR_SetNumberOfColumnsToRead", OMR_GetLastError)
            GoTo OPENDEVICE_ERROR
        End If
        bReturn = OMR_SetReadingMethod(lReadingMethod, lMultipleValue)
        If Not bReturn Then
            ErrorMessage("OMR_SetReadingMethod", OMR_GetLastError)
            GoTo OPENDEVICE_ERROR
        End If
        ' The settings block writes back the values it just read, with two exceptions.
        ' lBackSensorUnit is forced to 1 here, and the back side is read only while it is 1.
        lBackSensorUnit = SR_ENABLE
        bReturn = OMR_SetBackSensorUnit(lBackSensorUnit)
        If Not bReturn Then
            ErrorMessage("OMR_SetBackSensorUnit", OMR_GetLastError)
            GoTo OPENDEVICE_ERROR
        End If
        bReturn = OMR_SetSheetThickness(lSheetThickness)
        If Not bReturn Then
            ErrorMessage("OMR_SetSheetThickness", OMR_GetLastError)
            GoTo OPENDEVICE_ERROR
        End If
        ' Both skew values are reset to 1, replacing the values read from
        ' OMR_GetWarningError. dwWarningError is written back as it was read.
        lSkewCol = 1  'デフォルト値
        lSkewLevel = 1  'デフォルト値
        bReturn = OMR_SetWarningError(dwWarningError, lSkewCol, lSkewLevel)
        If Not bReturn Then
            ErrorMessage("OMR_SetWarningError", OMR_GetLastError)
            GoTo OPENDEVICE_ERROR
        End If
        bReturn = OMR_SetPanelConfig(lPanelConfig)
        If Not bReturn Then
            ErrorMessage("OMR_SetPanelConfig", OMR_GetLastError)
            GoTo OPENDEVICE_ERROR
        End If
        bReturn = OMR_SetBuzzerConfig(lBuzzerVolume, lBuzzerTone)
        If Not bReturn Then
            ErrorMessage("OMR_SetBuzzerConfig", OMR_GetLastError)
            GoTo OPENDEVICE_ERROR
        End If
        bReturn = OMR_SetID(ID(0))  'コマンド設定情報にIDを設定
        If Not bReturn Then
            ErrorMessage("OMR_SetID", OMR_GetLastError)
            GoTo OPENDEVICE_ERROR
        End If
        'バーコード初期設定
        If bReadBarCode Then
            ' Setup stops only when the masked unit bits match neither the vertical nor the
            ' horizontal barcode value. For example, a value equal to SR_DEVICE_UNIT_BARCODE_H
            ' makes the second test false, so setup continues.
            If ((dwDeviceInfo And SR_DEVICE_UNIT_BARCODE_MASK) <> SR_DEVICE_UNIT_BARCODE_V) _
                And ((dwDeviceInfo And SR_DEVICE_UNIT_BARCODE_MASK) <> SR_DEVICE_UNIT_BARCODE_H) Then

                MessageBox.Show( _
                     "バーコードユニットは未接続です｡", _
                     "OMRAPI_Sample", _
                     MessageBoxButtons.OK, _
                     MessageBoxIcon.Information)
                GoTo OPENDEVICE_ERROR
            End If
            bReturn = OMR_SetBarcodeReaderUnit(SR_ENABLE)    'バーコードリーダ動作設定(0:使用しない 1:使用)
            If Not bReturn Then
                ErrorMessage("OMR_SetBarcodeReaderUnit", OMR_GetLastError)
                GoTo OPENDEVICE_ERROR
            End If
            bReturn = OMR_SetBarCodeArea(Area(0)) 'バーコードエリア設定(開始列,開始行,終了列,終了行)
            If Not bReturn Then
                ErrorMessage("OMR_SetBarCodeArea", OMR_GetLastError)
                GoTo OPENDEVICE_ERROR
            End If
            bReturn = OMR_SetBarCodeReadType(15) '読み込みデータタイプの設定
            If Not bReturn Then
                ErrorMessage("OMR_SetBarCodeReadType", OMR_GetLastError)
                GoTo OPENDEVICE_ERROR
            End If
            bReturn = OMR_SetBarCodeCheckDigit("a"c, SR_BARCODE_CD.SR_BARCODE_CD_DISABLE)        'チェックデジット条件
            If Not bReturn Then
                ErrorMessage("OMR_SetBarCodeCheckDigit", OMR_GetLastError)
                GoTo OPENDEVICE_ERROR
            End If
            bReturn = OMR_SetBarCodeOption("d"c, 34) '向き,読み込み開始信号位置
            If Not bReturn Then
                ErrorMessage("OMR_SetBarCodeOption", OMR_GetLastError)
                GoTo OPENDEVICE_ERROR
            End If
        End If
        If bPrint Then
            ' Printing is allowed when either the printer bits or the stacker bits match. It is
            ' refused only when both tests fail.
            If ((dwDeviceInfo And SR_DEVICE_UNIT_PRINTER_MASK) <> SR_DEVICE_UNIT_PRINTER) _
                And ((dwDeviceInfo And SR_DEVICE_UNIT_STACKER_MASK) <> SR_DEVICE_UNIT_STACKER) Then
                MessageBox.Show( _
                     "プリンタユニットは未接続です｡", _
                     "OMRAPI_Sample", _
                     MessageBoxButtons.OK, _
                     MessageBoxIcon.Information)
                GoTo OPENDEVICE_ERROR
            End If
            ' 内部印字文字列
            bReturn = OMR_SetPrinterUnit(SR_ENABLE)  ' プリンタユニットを使用する
            If Not bReturn Then
                ErrorMessage("OMR_SetPrinterUnit", OMR_GetLastError)
                GoTo OPENDEVICE_ERROR
            End If
            bReturn = OMR_SetPrinterUnit(SR_ENABLE)  ' プリンタユニットを使用する
            If Not bReturn Then
                ErrorMessage("OMR_SetPrinterUnit", OMR_GetLastError)
                GoTo OPENDEVICE_ERROR
            End If
            bReturn = OMR_SetPrintMode(2)   ' 内部印字文字列
            If Not bReturn Then
                ErrorMessage("OMR_SetPrintMode", OMR_GetLastError)
                GoTo OPENDEVICE_ERROR
            End If
            bReturn = OMR_SetPrintPosition(0) ' 始まりは信号から
            If Not bReturn Then
                ErrorMessage("OMR_SetPrintPosition", OMR_GetLastError)
                GoTo OPENDEVICE_ERROR
            End If
            bReturn = OMR_SetPrintAngle(1) ' 印字角度は90度
            If Not bReturn Then
                ErrorMessage("OMR_SetPrintAngle", OMR_GetLastError)
                GoTo OPENDEVICE_ERROR
            End If
            bReturn = OMR_SetPrintFontSize(32)   ' 通常サイズ
            If Not bReturn Then
                ErrorMessage("OMR_SetPrintFontSize", OMR_GetLastError)
                GoTo OPENDEVICE_ERROR
            End If
            bReturn = OMR_SetPrintFontPitch(8)   ' 文字ピッチ(Pt)
            If Not bReturn Then
                ErrorMessage("OMR_SetPrintFontPitch", OMR_GetLastError)
                GoTo OPENDEVICE_ERROR
            End If
            ' Strings 1 to 3 are registered here and printed in the order given to
            ' OMR_SetPrintOrder. The loop registers the same strings again for each sheet.
            bReturn = OMR_SetPrintString(1, "TORVONEX ")    ' 印字文字列
            If Not bReturn Then
                ErrorMessage("OMR_SetPrintString", OMR_GetLastError)
                GoTo OPENDEVICE_ERROR
            End If
            bReturn = OMR_SetPrintString(2, "PRINT ")    ' 印字文字列
            If Not bReturn Then
                ErrorMessage("OMR_SetPrintString", OMR_GetLastError)
                GoTo OPENDEVICE_ERROR
            End If
            bReturn = OMR_SetPrintString(3, "SANPLE ")    ' 印字文字列
            If Not bReturn Then
                ErrorMessage("OMR_SetPrintString", OMR_GetLastError)
                GoTo OPENDEVICE_ERROR
            End If
            bReturn = OMR_SetPrintOrder(1, 2, 3)    ' 印字順序
            If Not bReturn Then
                ErrorMessage("OMR_SetPrintOrder", OMR_GetLastError)
                GoTo OPENDEVICE_ERROR
            End If
        End If

        ' Cleared once per click. Each sheet's text is then appended, so the box holds every sheet
        ' from this run.
        RICH_TEXT_BOX.Text = ""
        While (1)

            strTextBuffer = ""
            ' Called once per sheet, so each sheet gets its own millisecond timestamp and file
            ' name, and the first line of its text names that file.
            GetFilePath(strFilePath, strTime)       'フォルダパスを取得　日付を生成
            strTextBuffer += String.Format("[Data_{0}.csv]", strTime) & vbCrLf
            bReturn = OMR_FeedSheet()               'シート給紙
            ' The result of OMR_FeedSheet is ignored, and the last error decides what happens.
            ' Error Q1 (empty hopper) ends the run with an information message, any other nonzero
            ' code ends it with an error message, and both paths lead to the close.
            If (0UL <> OMR_GetLastError) And (OMR_STATUS.SR_ERROR_STATUS_Q1 = OMR_GetLastError) Then
                MsgBox("ホッパが空になりました｡", MsgBoxStyle.Information, "OMRAPI_Sample")
                Exit While
            ElseIf 0UL <> OMR_GetLastError Then
                ErrorMessage("OMR_FeedSheet", OMR_GetLastError)
                Exit While
            End If

            ' Set to the full grid before each read. OutputMarkData uses these same fields to
            ' index MarkData row by row.
            MarkInfo.columns = SR_COL_MAX
            MarkInfo.rows = SR_ROW_MAX
            strTextBuffer += "[Front MarkData]" & vbCrLf

            dwStatus = OMR_GetMarks(SR_PAGE.SR_PAGE_FRONT, MarkInfo, MarkData(0)) 'OMRデータ読込
            ' OMR_GetMarks returns its status directly, so that value, not the last error, goes to
            ' ErrorMessage.
            If OMR_STATUS.SR_SUCCESS <> dwStatus Then
                ErrorMessage("OMR_GetMarks", dwStatus)
                Exit While
            End If
            strTextBuffer += OutputMarkData(MarkInfo, MarkData)
            ' The back side is read only when bits 16 to 19 of the device info equal 1 and
            ' lBackSensorUnit is 1.
            If ((dwDeviceInfo And SR_DEVICE_UNIT_BACK_MASK) = SR_DEVICE_UNIT_BACK) And (lBackSensorUnit = SR_ENABLE) Then
                strTextBuffer += "[Back MarkData]" & vbCrLf
                dwStatus = OMR_GetMarks(SR_PAGE.SR_PAGE_BACK, MarkInfo, MarkData(0)) 'OMRデータ読込
                If OMR_STATUS.SR_SUCCESS <> dwStatus Then
                    ErrorMessage("OMR_GetMarks", dwStatus)
                    Exit While
                End If
                strTextBuffer += OutputMarkData(MarkInfo, MarkData)
            End If
            'バーコード情報を出力
            If Not (bReadBarCode) Then
                ' Skipping the barcode block still reaches the print strings, the display and the
                ' file save.
                GoTo PRINTER_OUTPUT
            End If
            bReturn = OMR_GetBarcodeInfo(nReadCount, nAreaCount)        'バーコード読込数を取得する
            If Not bReturn Then
                ErrorMessage("OMR_GetBarcodeInfo", OMR_GetLastError)
                Exit While
            End If
            strTextBuffer += String.Format("[BarcodeData],ReadingCount,{0:00}", nReadCount) & vbCrLf
            ' With zero barcodes, the count line is still written, but no data lines follow it.
            If 0 <> nReadCount Then
                For iCount = 0 To nReadCount - 1
                    ' Set to 256, the width of a data row, before each call. OutputBarcodeData
                    ' later uses the same entry as the number of bytes to print. Barcodes are
                    ' numbered from 1 for the API, so index iCount asks for barcode iCount + 1.
                    pnBcDataLen(iCount) = 256
                    bReturn = OMR_GetBarcodeData(iCount + 1, _
                                      pszBcType(iCount), _
                                      pnBcDataLen(iCount), _
                                      pszBcData(iCount, 0))      'バーコード読込データを取得する
                    If Not bReturn Then
                        ErrorMessage("OMR_GetBarcodeData", OMR_GetLastError)
                        ' A failed data read skips the barcode text for this sheet, but the
                        ' sheet's text is still shown and saved.
                        GoTo PRINTER_OUTPUT
                    End If
                Next  'iCount
                strTextBuffer += OutputBarcodeData(nReadCount, pszBcData, pszBcType, pnBcDataLen) & vbCrLf
            End If
PRINTER_OUTPUT:
            If bPrint Then
                ' 印字文字列
                bReturn = OMR_SetPrintString(1, "TORVONEX ")    ' 印字文字列
                If Not bReturn Then
                    ErrorMessage("OMR_SetPrintString", OMR_GetLastError)
                    Exit While
                End If
                bReturn = OMR_SetPrintString(2, "PRINT ")    ' 印字文字列
                If Not bReturn Then
                    ErrorMessage("OMR_SetPrintString", OMR_GetLastError)
                    Exit While
                End If
                bReturn = OMR_SetPrintString(3, "SANPLE ")    ' 印字文字列
                If Not bReturn Then
                    ErrorMessage("OMR_SetPrintString", OMR_GetLastError)
                    Exit While
                End If
                bReturn = OMR_SetPrintOrder(1, 2, 3)    ' 印字順序
                If Not bReturn Then
                    ErrorMessage("OMR_SetPrintOrder", OMR_GetLastError)
                    Exit While
                End If
            End If

            ' Shows the text first, then saves it. The refresh repaints the form, because this
            ' loop does not return to the message loop until it ends.
            RICH_TEXT_BOX.AppendText(strTextBuffer)                'リッチテキストボックスに読込データを表示
            SaveTextBuffer(strTextBuffer, strTime, strFilePath)    'ファイル出力
            Me.Refresh()

        End While
OPENDEVICE_ERROR:
        '機器のクロ－ズ処理
        If bOpenFg = 1 Then
            ' A close failure is reported, but the handler still returns normally.
            dwStatus = OMR_CloseDevice
            If OMR_STATUS.SR_SUCCESS <> dwStatus Then
                ErrorMessage("OMR_CloseDevice", OMR_GetLastError)
            End If
        End If
    End Sub

    Private Sub B_QUIT_Click(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles B_QUIT.Click
        Dim iRet As Integer = 0
        ' The form closes only on Yes. Any other answer leaves it open.
        iRet = MessageBox.Show( _
                "サンプルプログラムを終了しますか?", _
                "OMRAPI_Sample", _
                MessageBoxButtons.YesNo, _
                MessageBoxIcon.Information)
        If iRet = DialogResult.Yes Then
            Me.Close()
        End If
    End Sub

    '-------------------------------------------------
    '機能： エラーメッセージを表示
    '引数： in sFuncName 関数名
    '       in_ dwStatus ステータス
    '戻値： なし
    '説明： エラーメッセージを表示
    '-------------------------------------------------
    Public Sub ErrorMessage(ByRef sFuncName As String, ByVal dwStatus As Integer)
        ' The status is shown as eight hexadecimal digits.
        Dim sException As String = String.Format("{0} エラー (0x{1:X8})", sFuncName, dwStatus)

        ' The status is formatted as a 32-bit value, so 255 appears as "(0x000000FF)". The
        ' function name is shown as passed.
        MessageBox.Show( _
              sException, _
              "OMRAPI_Sample", _
              MessageBoxButtons.OK, _
              MessageBoxIcon.Information)
    End Sub

    '-------------------------------------------------
    '機能： OMR情報の出力
    '引数： in MarkInfo マーク情報
    '       in pszMarks マークデータバッファ
    '戻値： データ
    '説明： マークデータの出力
    '-------------------------------------------------
    Public Function OutputMarkData(ByVal MarkInfo As OMR_MARK_INFO, ByRef pszMarks() As Byte) As String
        ' Builds a grid only when the first mark byte is nonzero and there are more than 4
        ' columns. The grid has a header of 2-digit column numbers, then one line per row starting
        ' with a 3-digit row number. For example, 5 columns give the header "   ,01,02,03,04,05,".
        Dim i As Integer                   'ループカウンタ
        Dim j As Integer                   'ループカウンタ
        Dim mark As Integer
        Dim strMarkData As String = Nothing
        '一部でもマークを読込んでいる場合、Front(Back) MarkData の情報を表示
        If (0 <> pszMarks(0)) And (MarkInfo.columns > 4) Then
            strMarkData = "   ,"
            For i = 0 To (MarkInfo.columns - 1)
                strMarkData += String.Format("{0:00},", i + 1)
            Next
            strMarkData += vbCrLf
            For i = 0 To (MarkInfo.rows - 1)
                strMarkData += String.Format("{0:000},", i + 1)
                For j = 0 To (MarkInfo.columns - 1)
                    ' Marks are stored row by row. With 5 columns, row 2 column 3 (i = 1, j = 2)
                    ' is at index 1 * 5 + 2 = 7.
                    mark = pszMarks(i * MarkInfo.columns + j)
                    strMarkData += String.Format("{0:00},", mark)
                Next
                strMarkData += vbCrLf
            Next
        End If
        ' A line break is always added. When the grid is skipped, strMarkData is still Nothing, so
        ' the result is just a blank line.
        strMarkData += vbCrLf
        Return (strMarkData)
    End Function

    '-------------------------------------------------
    '機能： バーコード情報の出力
    '引数： in nReadCount バーコード情報数
    '      ： in pszBcData バーコードのデータバッファ
    '　    i : in pszBcType バーコードのデータタイプ
    '      ： in BcDataLen バーコードのデータ長
    '戻値： 出力データ
    '説明： バーコードのデータタイプ
    '       バーコードデータ
    '-------------------------------------------------
    Public Function OutputBarcodeData(ByRef nReadCount As Integer, ByRef sBcData(,) As Byte, ByVal sBcType() As Byte, ByVal nBcDataLen() As Integer) As String
        ' Makes one line per barcode: a 2-digit number, the type name padded to 15 characters, a
        ' colon, then the data bytes as characters. For example, type "d" with data "4901234"
        ' gives "01,JAN/EAN/UPC    :4901234". With nReadCount 0 it returns Nothing, but the caller
        ' only calls it when the count is nonzero.
        Dim i As Integer            'ループカウンタ
        Dim j As Integer            'ループカウンタ
        Dim sValue As String = Nothing
        Dim message As String
        Dim type As String = Nothing

        For i = 0 To (nReadCount - 1)
            ' Reset for each barcode so data from one barcode does not carry into the next.
            message = Nothing
            ' The type byte is a letter code. "@" leaves the type blank.
            Select Case Chr(sBcType(i))
                Case "a"
                    type = "CODE-39"
                Case "b"
                    type = "ITF"
                Case "c"
                    type = "NW-7"
                Case "d"
                    type = "JAN/EAN/UPC"
                Case "e"
                    type = "CODE-128"
                Case "f"
                    type = "INDUSTRIAL 2OF5"
                Case "g"
                    type = "COOP 2OF5"
                Case "h"
                    type = "CODE-93"
                Case "@"
                    '解読中
                    type = Nothing
                Case Else
                    ' Any byte other than the listed letters and "@" is shown as UNKNOWN, not as
                    ' an error.
                    type = "UNKNOWN"
            End Select

            For j = 0 To (nBcDataLen(i) - 1) 'バーコードデータ
                ' Each byte becomes one character through Chr, so multi-byte encodings are not
                ' combined.
                message += Chr(sBcData(i, j))
            Next
            sValue += String.Format("{0:00},{1,-15}:{2}", i + 1, type, message) & vbCrLf
        Next
        Return (sValue)
    End Function

    Public Sub GetFilePath(ByRef pstrFolderPath As String, ByRef pstrTime As String)

        Dim NowDate As DateTime = DateTime.Now '現在時刻の取得
        ' A 17-digit timestamp down to milliseconds, for example "20240101093000123", used in both
        ' the file name and the text header.
        pstrTime = NowDate.ToString("yyyyMMddHHmmssfff")

        ' Files are written next to the application's executable, not in a user-chosen folder.
        pstrFolderPath = My.Application.Info.DirectoryPath


    End Sub
    Public Sub SaveTextBuffer(ByVal strTextBuffer As String, ByRef strTime As String, ByRef strFolderPath As String)
        Dim sw As StreamWriter = Nothing        ' ストリームライタ
        Dim strFilePath As String
        ' The path is built as folder\Data_<timestamp>.csv, the same name the text header shows.
        strFilePath = strFolderPath & "\" & "Data_" & strTime & ".csv"

        ' ファイルのオープン
        Try
            ' CSV書き込み
            sw = New StreamWriter(strFilePath, True)
            ' The True argument opens the file in append mode, so a repeated timestamp adds to the
            ' existing file instead of replacing it.
            sw.Write(strTextBuffer)
        Finally
            ' The Finally block closes the writer even when Write throws. With no Catch, the
            ' exception still reaches the click handler.
            If sw IsNot Nothing Then
                sw.Close()
            End If
        End Try

    End Sub

End Class
