Imports Project1

''' <summary>
''' Each test runs Form1's continuous feed over sheet files in the Driver's hopper. SkDvApi.vb feeds
''' one sheet every 200 ms on its own thread and keeps module-wide state, so the tests rely on
''' running one at a time.
''' </summary>
Public Class Project1Tests

    ''' <summary>
    ''' As in the other test class, the output of earlier runs is deleted first, so files such as
    ''' 001MarkF.csv belong to this test.
    ''' </summary>
    Private ReadOnly folder As String = Driver.CleanOutput(Project1.My.MyProject.Application.Info.DirectoryPath)

    Private Function Output(ByVal name As String) As String
        Return IO.File.ReadAllText(IO.Path.Combine(folder, name))
    End Function

    ''' <summary>Runs Cont Feed on the sheets to its end: the feed count, status, boxes and printed lines.</summary>
    Private Shared Function RunFeed(ByVal ParamArray sheets() As String) As (Count As String, Status As String, Boxes As List(Of String), Printed As String)
        ' The feed thread writes its "print sheet" and "reject sheet" lines with
        ' Console.WriteLine. Console.Out is captured here and restored in Finally, even when an
        ' assertion fails.
        Dim original As IO.TextWriter = Console.Out
        Dim printed As New IO.StringWriter
        Console.SetOut(printed)
        Try
            Using d As New Driver(sheets), form As New Form1
                form.Show()
                form.Command_RunContFeed.PerformClick()
                ' The run button is enabled again once the run is over; WaitUntil gives False
                ' after 30 seconds, so a run that never ends fails here.
                Assert.True(d.WaitUntil(Function() form.Command_RunContFeed.Enabled))
                ' A zero handle shows that the form closed the device after the run.
                Assert.Equal(0, hSkDevice)
                Return (form.Label_FeedCount.Text.Trim(), form.Label_Status.Text, d.Boxes, printed.ToString())
            End Using
        Finally
            Console.SetOut(original)
        End Try
    End Function

    <Fact>
    Public Sub StartShowsContFeedReadyAndCancelGreyed()
        Using form As New Form1
            form.Show()
            Assert.True(form.Command_RunContFeed.Enabled)
            Assert.False(form.Command_Cancel.Enabled)
            Assert.Equal("0", form.Label_FeedCount.Text)
            Assert.Equal("Status", form.Label_Status.Text)
        End Using
    End Sub

    <Fact>
    Public Sub ContFeedSavesEachSheetsFilesAndEndsWithHopperEmpty()
        ' Sheet one has four front rows of three marks, one back row and two barcodes, sheet two
        ' has four rows of one mark, and sheet three has five rows of two marks.
        Dim run = RunFeed(Driver.Sheet(4, "2,0,0", "B 1,2" & vbLf & "C a,A-1" & vbLf & "C d,49" & vbLf), Driver.Sheet(4, "3"), Driver.Sheet(5, "4,1"))
        Assert.Equal({"|Hopper Empty"}, run.Boxes)
        Assert.Equal("3", run.Count)
        Assert.Equal("Status:0x0", run.Status)
        ' Unlike the other program's output, the header counts columns from 1, each row starts
        ' with its number, and no comma trails.
        Assert.Equal(",1,2,3" & vbCrLf & "1,2,0,0" & vbCrLf & "2,2,0,0" & vbCrLf & "3,2,0,0" & vbCrLf & "4,2,0,0" & vbCrLf, Output("001MarkF.csv"))
        Assert.Equal(",1,2" & vbCrLf & "1,1,2" & vbCrLf, Output("001MarkB.csv"))
        ' Each barcode file holds the type letter and the text, exactly as on the sheet's C line.
        Assert.Equal("a,A-1", Output("001Bc1.txt"))
        Assert.Equal("d,49", Output("001Bc2.txt"))
        Assert.Equal(",1,2" & vbCrLf & "1,4,1" & vbCrLf & "2,4,1" & vbCrLf & "3,4,1" & vbCrLf & "4,4,1" & vbCrLf & "5,4,1" & vbCrLf, Output("003MarkF.csv"))
        For Each name As String In {"001ImageF.jpg", "001ImageB.jpg", "002ImageF.jpg", "003ImageF.jpg"}
            ' Only the first two bytes, FF D8, are checked; the JPEG format begins every file with
            ' them.
            Assert.Equal({&HFF, &HD8}, IO.File.ReadAllBytes(IO.Path.Combine(folder, name)).Take(2).Select(Function(b) CInt(b)))
        Next
        ' Sheet two has no back rows and no barcodes, so no back CSV and no barcode file are
        ' written for it.
        Assert.False(IO.File.Exists(IO.Path.Combine(folder, "002MarkB.csv")) OrElse IO.File.Exists(IO.Path.Combine(folder, "002Bc1.txt")))
    End Sub

    <Fact>
    Public Sub CallbackStopsRejectsAndPrintsByTheFrontMarks()
        ' Three or fewer front rows: the run stops at that sheet, which is rejected.
        Dim run = RunFeed(Driver.Sheet(4, "1"), Driver.Sheet(3, "1"), Driver.Sheet(4, "1"))
        ' Sheet two is the one that stops the run, so two sheets are counted and the status reads
        ' Success.
        Assert.Equal(("2", "Success  Status:0x0"), (run.Count, run.Status))
        Assert.Equal("reject sheet 2 (002.txt)" & vbLf, run.Printed.Replace(vbCrLf, vbLf))
        ' Mark byte 1 above 5 stops the run.
        run = RunFeed(Driver.Sheet(4, "1,6,0,0,0,0"), Driver.Sheet(4, "1"))
        ' Sheet one stops the run, and with neither byte 3 nor byte 5 above 5 nothing is printed.
        Assert.Equal(("1", "Success  Status:0x0", ""), (run.Count, run.Status, run.Printed))
        ' Byte 3 above 5 prints the string on the sheet, byte 5 above 5 rejects it; 5 does neither.
        run = RunFeed(Driver.Sheet(4, "1,5,5,6,5,5"), Driver.Sheet(4, "1,0,0,5,0,6"))
        ' Neither sheet stops the run, so it runs to the last sheet and ends with the Hopper Empty
        ' box.
        Assert.Equal({"|Hopper Empty"}, run.Boxes)
        Assert.Equal("print sheet 1 (001.txt): ABCDEFG" & vbLf & "reject sheet 2 (002.txt)" & vbLf, run.Printed.Replace(vbCrLf, vbLf))
    End Sub

    <Fact>
    Public Sub CancelEndsTheRunMidway()
        ' Forty sheets at 200 ms each give about eight seconds, time enough to cancel after the
        ' count first leaves 0.
        Using d As New Driver(Enumerable.Repeat(Driver.Sheet(4, "1"), 40).ToArray()), form As New Form1
            form.Show()
            form.Command_RunContFeed.PerformClick()
            Assert.True(d.WaitUntil(Function() form.Label_FeedCount.Text.Trim() <> "0"))
            form.Command_Cancel.PerformClick()
            Assert.True(d.WaitUntil(Function() form.Command_RunContFeed.Enabled))
            Assert.Equal("Cancel  Status:0x0", form.Label_Status.Text)
            ' The cancel ends the run with the sheet being fed, so at least one sheet is counted
            ' but not all 40, and no box is shown.
            Assert.InRange(CInt(form.Label_FeedCount.Text), 1, 39)
            Assert.Empty(d.Boxes)
            Assert.False(form.Command_Cancel.Enabled)
        End Using
    End Sub

    <Fact>
    Public Sub NoDeviceShowsTheStatusAndABoxTitledWithTheCall()
        Using d As New Driver(), form As New Form1
            Environment.SetEnvironmentVariable("SHEET_HOPPER", IO.Path.Combine(d.Hopper, "none"))
            form.Show()
            form.Command_RunContFeed.PerformClick()
            ' The box's caption names the call that failed, and its text carries the status in
            ' hex, as the label does.
            Assert.Equal({"SkDv_OpenSingle|Status:0x20210002"}, d.Boxes)
            Assert.Equal("Status:0x20210002", form.Label_Status.Text)
            Assert.Equal(0, hSkDevice)
        End Using
        ' An empty hopper fails the feed request: the open device is closed again.
        Using d As New Driver(), form As New Form1
            form.Show()
            form.Command_RunContFeed.PerformClick()
            Assert.Equal({"SkDv_ReqContFeedSheet|Status:0x20028880"}, d.Boxes)
            Assert.Equal(0, hSkDevice)
        End Using
    End Sub

    <Fact>
    Public Sub CloseIsRefusedWhileTheDeviceIsOpen()
        ' Five sheets make the run last long enough that the first Close arrives while it is still
        ' going. That Close is refused, and the second one, after the run, disposes the form.
        Using d As New Driver(Enumerable.Repeat(Driver.Sheet(4, "1"), 5).ToArray()), form As New Form1
            form.Show()
            form.Command_RunContFeed.PerformClick()
            form.Close()
            Assert.False(form.IsDisposed)
            Assert.True(d.WaitUntil(Function() form.Command_RunContFeed.Enabled))
            form.Close()
            Assert.True(form.IsDisposed)
        End Using
    End Sub

End Class
