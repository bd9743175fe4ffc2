' Holds the device handle shared with Form1, where zero means no device is open, and the callback
' that Form1 registers for each sheet during a continuous feed. For each sheet, the callback reads
' both sides' marks and up to ten barcodes, then sets the stop, print and reject flags in
' PrintEject.
Option Strict On
Option Explicit On

Imports SkDvSr3500ImgApi
Imports SkDvSr11000Api

Module Module1

    Public hSkDevice As Integer

    Sub ContFeed_Callback(ByVal iSheetNumber As Integer, _
                       ByRef PrintEject As SkDvSr11000Prm.SK_DV_REQ_PRINT_EJECT _
                       , ByVal lpParameter As Integer)

        Dim pMarkInfo(1) As SkDvSrSeriesPrm.SK_DV_MARK_INFO
        Dim pMarkDataF(7440) As Byte
        Dim pMarkDataB(7440) As Byte
        For i As Integer = 0 To 1
            pMarkInfo(i).iColumns = 0
            pMarkInfo(i).iRows = 0
        Next
        SkDv_GetContDataMarks_Now(hSkDevice, 0, pMarkInfo(0), pMarkDataF(0), 7440)

        SkDv_GetContDataMarks_Now(hSkDevice, 1, pMarkInfo(1), pMarkDataB(0), 7440)

        Dim pDataBcType(9) As Byte
        ' These buffers have room for ten barcodes of 289 bytes each.
        Dim pDataBarcode(9, 288) As Byte
        Dim pBarcodeSize(9) As Integer

        Dim lBarcodeCount As Integer = 0
        Dim i1 As Integer
        SkDv_GetContDataBarcodesCount_Now(hSkDevice, lBarcodeCount)
        For i1 = 1 To lBarcodeCount
            pBarcodeSize(i1 - 1) = 288
            SkDv_GetContDataBarcodesData_Now(hSkDevice, i1, pDataBcType(i1 - 1), pDataBarcode(i1 - 1, 0), pBarcodeSize(i1 - 1))
        Next

        ' The callback only ever sets flags to 1 and never clears them. If the front has 3 rows or
        ' fewer, the sheet is stopped and rejected. Otherwise front bytes 1, 3 and 5 are each
        ' compared with 5, so pMarkDataF(3) = 6 sets iPrint.
        If (pMarkInfo(0).iRows <= 3) Then
            PrintEject.iStop = 1
            PrintEject.iReject = 1
        Else
            If (pMarkDataF(1) > 5) Then
                PrintEject.iStop = 1
            End If
            If (pMarkDataF(3) > 5) Then
                PrintEject.iPrint = 1
            End If
            If (pMarkDataF(5) > 5) Then
                PrintEject.iReject = 1
            End If
        End If

    End Sub
End Module
