Imports OMRAPI_Sample

''' <summary>
''' Each test builds the OMRAPI_Sample window, clicks its buttons and checks three things: the boxes
''' the Driver recorded and answered, the Data_*.csv files left in the program folder, and the rich
''' text box. Driver.vb turns off parallel test runs for the assembly, so tests never share the
''' environment variables or the output folder at the same time.
''' </summary>
Public Class OMRAPISampleTests

    ''' <summary>
    ''' A run that reaches its end is expected to show exactly this one box, recorded as
    ''' "caption|text".
    ''' </summary>
    Private Const HOPPER_EMPTY As String = "OMRAPI_Sample|ホッパが空になりました｡"
    ''' <summary>
    ''' xUnit builds a new instance for each test, so this runs before every test and deletes the
    ''' Data_*.csv and 0*.* files. Counts such as "two files" then see only that test's output.
    ''' </summary>
    Private ReadOnly folder As String = Driver.CleanOutput(OMRAPI_Sample.My.MyProject.Application.Info.DirectoryPath)

    ''' <summary>
    ''' The CSV files hold CRLF line ends, so both sides are brought to LF before the rich text
    ''' box's text is compared with them.
    ''' </summary>
    Private Shared Function Lf(ByVal text As String) As String
        Return text.Replace(vbCrLf, vbLf)
    End Function

    ''' <summary>
    ''' The group's Controls collection is expected to hold these three captions in this order, with
    ''' nothing in the text box yet.
    ''' </summary>
    <Fact>
    Public Sub StartShowsTheReadGroupTextBoxAndQuit()
        Using form As New OMRAPI_Sample.OMRAPI_Sample
            form.Show()
            Assert.Equal("OMRAPI_Sample", form.Text)
            Assert.Equal({"印字", "マーク読取", "バーコード読取"}, form.G_READ.Controls.Cast(Of Control).Select(Function(c) c.Text))
            Assert.True(form.RICH_TEXT_BOX.Visible AndAlso form.B_QUIT.Visible AndAlso form.G_READ.Visible)
            Assert.Equal("", form.RICH_TEXT_BOX.Text)
        End Using
    End Sub

    ''' <summary>
    ''' The assertions follow the click with no WaitUntil, so the whole run, including the answered
    ''' box, must finish inside PerformClick.
    ''' </summary>
    <Fact>
    Public Sub MarkReadShowsAndSavesEachSheetUntilTheHopperIsEmpty()
        ' Sheet one has two front rows of six marks and one back row of five; sheet two has a
        ' single front row of five marks and no back side.
        Using d As New Driver(Driver.Sheet(2, "7,0,0,0,0,1", "B 3,4,5,6,7" & vbLf), Driver.Sheet(1, "9,9,9,9,9")), form As New OMRAPI_Sample.OMRAPI_Sample
            form.Show()
            form.B_MARK_ONLY.PerformClick()
            Assert.Equal({HOPPER_EMPTY}, d.Boxes)
            ' Sorting by name puts the first sheet's file first, and each file opens with its own
            ' name in brackets.
            Dim files() As String = IO.Directory.GetFiles(folder, "Data_*.csv").OrderBy(Function(f) f).ToArray()
            Assert.Equal(2, files.Length)
            Dim texts() As String = files.Select(Function(f) IO.File.ReadAllText(f)).ToArray()
            ' Columns are numbered 01 upward, rows 001 upward, and every value is two digits
            ' followed by a comma. A blank line ends each side.
            Assert.Equal("[" & IO.Path.GetFileName(files(0)) & "]" & vbCrLf & "[Front MarkData]" & vbCrLf &
                         "   ,01,02,03,04,05,06," & vbCrLf & "001,07,00,00,00,00,01," & vbCrLf & "002,07,00,00,00,00,01," & vbCrLf & vbCrLf &
                         "[Back MarkData]" & vbCrLf & "   ,01,02,03,04,05," & vbCrLf & "001,03,04,05,06,07," & vbCrLf & vbCrLf, texts(0))
            ' Sheet two has no back rows, so "[Back MarkData]" is followed only by a blank line.
            Assert.EndsWith("[Front MarkData]" & vbCrLf & "   ,01,02,03,04,05," & vbCrLf & "001,09,09,09,09,09," & vbCrLf & vbCrLf &
                            "[Back MarkData]" & vbCrLf & vbCrLf, texts(1))
            ' The text box is expected to hold the files' texts, joined in sheet order.
            Assert.Equal(Lf(String.Concat(texts)), Lf(form.RICH_TEXT_BOX.Text))
        End Using
    End Sub

    ''' <summary>Mark read once more with only the given units on the reader: the boxes shown.</summary>
    Private Shared Function ReadWithUnits(ByVal units As String, ByVal d As Driver, ByVal form As OMRAPI_Sample.OMRAPI_Sample) As List(Of String)
        ' OMR_UNITS names the units that are present. It is cleared in Finally so that later tests
        ' see it unset even if the click throws. The live Boxes list is returned, not a copy.
        Try
            Environment.SetEnvironmentVariable("OMR_UNITS", units)
            d.Boxes.Clear()
            form.B_MARK_ONLY.PerformClick()
            Return d.Boxes
        Finally
            Environment.SetEnvironmentVariable("OMR_UNITS", Nothing)
        End Try
    End Function

    <Fact>
    Public Sub BarcodesListEachCodeOrSayTheUnitIsNotConnected()
        ' The two C lines give type letters a and h. Each type name is padded to 15 characters
        ' before the colon, and the count is shown in two digits.
        Using d As New Driver(Driver.Sheet(1, "1,0,0,0,0", "C a,AB-12" & vbLf & "C h,X9" & vbLf)), form As New OMRAPI_Sample.OMRAPI_Sample
            form.Show()
            form.CHECK_BARCODE.Checked = True
            form.B_MARK_ONLY.PerformClick()
            Assert.Equal({HOPPER_EMPTY}, d.Boxes)
            Assert.Contains("[BarcodeData],ReadingCount,02" & vbLf & "01,CODE-39        :AB-12" & vbLf & "02,CODE-93        :X9" & vbLf,
                            Lf(form.RICH_TEXT_BOX.Text))
            ' Without the barcode unit, only the not-connected box is expected; no hopper-empty
            ' box follows it.
            Assert.Equal({"OMRAPI_Sample|バーコードユニットは未接続です｡"}, ReadWithUnits("back,printer", d, form))
        End Using
    End Sub

    <Fact>
    Public Sub PrintingRunsWithAPrinterOrSaysItIsNotConnected()
        Using d As New Driver(Driver.Sheet(1, "1,0,0,0,0")), form As New OMRAPI_Sample.OMRAPI_Sample
            form.Show()
            form.CHECK_PRINT.Checked = True
            form.B_MARK_ONLY.PerformClick()
            Assert.Equal({HOPPER_EMPTY}, d.Boxes)
            ' Without the printer unit, checking print gives only its not-connected box.
            Assert.Equal({"OMRAPI_Sample|プリンタユニットは未接続です｡"}, ReadWithUnits("back,barcode", d, form))
        End Using
    End Sub

    <Fact>
    Public Sub NoDeviceShowsTheOpenError()
        ' SHEET_HOPPER points at a folder that does not exist, so the open fails. The box carries
        ' the code in eight hex digits, and the text box stays empty.
        Using d As New Driver(), form As New OMRAPI_Sample.OMRAPI_Sample
            Environment.SetEnvironmentVariable("SHEET_HOPPER", IO.Path.Combine(d.Hopper, "none"))
            form.Show()
            form.B_MARK_ONLY.PerformClick()
            Assert.Equal({"OMRAPI_Sample|OMR_OpenDeviceUSB エラー (0x00000002)"}, d.Boxes)
            Assert.Equal("", form.RICH_TEXT_BOX.Text)
        End Using
    End Sub

    <Fact>
    Public Sub QuitClosesOnlyOnYes()
        ' The same question box is asked twice; only the Yes answer disposes the form.
        Using d As New Driver(), form As New OMRAPI_Sample.OMRAPI_Sample
            form.Show()
            d.Answer = DialogResult.No
            form.B_QUIT.PerformClick()
            Assert.False(form.IsDisposed)
            d.Answer = DialogResult.Yes
            form.B_QUIT.PerformClick()
            Assert.True(form.IsDisposed)
            Assert.Equal(2, d.Boxes.Count)
            Assert.All(d.Boxes, Sub(b) Assert.Equal("OMRAPI_Sample|サンプルプログラムを終了しますか?", b))
        End Using
    End Sub

    <Fact>
    Public Sub OutputMarkDataLaysOutRowsOnlyForAMarkedSheetOfFiveColumnsOrMore()
        Using form As New OMRAPI_Sample.OMRAPI_Sample
            ' Ten marks read as two rows of five, row by row: 1 to 5 go to row 001 and 6 to 10 to
            ' row 002.
            Dim marks() As Byte = {1, 2, 3, 4, 5, 6, 7, 8, 9, 10}
            Assert.Equal("   ,01,02,03,04,05," & vbCrLf & "001,01,02,03,04,05," & vbCrLf & "002,06,07,08,09,10," & vbCrLf & vbCrLf,
                         form.OutputMarkData(New OMR_MARK_INFO With {.rows = 2, .columns = 5}, marks))
            ' Four columns give only a CRLF, and so does five columns once marks(0) is set to 0.
            Assert.Equal(vbCrLf, form.OutputMarkData(New OMR_MARK_INFO With {.rows = 2, .columns = 4}, marks))
            marks(0) = 0
            Assert.Equal(vbCrLf, form.OutputMarkData(New OMR_MARK_INFO With {.rows = 2, .columns = 5}, marks))
        End Using
    End Sub

    <Fact>
    Public Sub OutputBarcodeDataNamesTheTypeAndCutsTheDataToItsLength()
        Using form As New OMRAPI_Sample.OMRAPI_Sample
            ' data is 3 by 6. Row 0 holds "123456", row 1 holds "ABCDEF", and row 2 stays zero.
            ' Lengths 2, 6 and 0 cut the rows to "12", "ABCDEF" and nothing, while types b, z and
            ' d name ITF, UNKNOWN and JAN/EAN/UPC.
            Dim data(2, 5) As Byte
            For i As Integer = 0 To 5
                data(0, i) = CByte(Asc("1"c) + i)
                data(1, i) = CByte(Asc("A"c) + i)
            Next
            Assert.Equal("01,ITF            :12" & vbCrLf & "02,UNKNOWN        :ABCDEF" & vbCrLf & "03,JAN/EAN/UPC    :" & vbCrLf,
                         form.OutputBarcodeData(3, data, {CByte(Asc("b"c)), CByte(Asc("z"c)), CByte(Asc("d"c))}, {2, 6, 0}))
        End Using
    End Sub

End Class
