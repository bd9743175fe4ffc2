Imports System.Reflection
Imports System.Threading

<Assembly: CollectionBehavior(DisableTestParallelization:=True)>

''' <summary>
''' Drives a program's window as a user would: its sheets go into a hopper folder of their own,
''' and each message box it shows is recorded as "caption|text" and answered with Answer.
''' </summary>
Public Class Driver
    Implements IDisposable

    Public ReadOnly Hopper As String = IO.Path.Combine(IO.Path.GetTempPath(), IO.Path.GetRandomFileName())
    Public ReadOnly Boxes As New List(Of String)
    Public Answer As DialogResult = DialogResult.OK
    Private ReadOnly answered As New HashSet(Of Form)
    Private WithEvents watcher As New System.Windows.Forms.Timer With {.Interval = 50}

    Public Sub New(ByVal ParamArray sheets() As String)
        IO.Directory.CreateDirectory(Hopper)
        For i As Integer = 0 To sheets.Length - 1
            IO.File.WriteAllText(IO.Path.Combine(Hopper, String.Format("{0:000}.txt", i + 1)), sheets(i))
        Next
        Environment.SetEnvironmentVariable("SHEET_HOPPER", Hopper)
        watcher.Start()
    End Sub

    ''' <summary>A sheet of the given front rows, each row the same marks.</summary>
    Public Shared Function Sheet(ByVal rows As Integer, ByVal marks As String, Optional ByVal rest As String = "") As String
        Return String.Concat(Enumerable.Repeat("F " & marks & vbLf, rows)) & rest
    End Function

    ''' <summary>Removes the files a run leaves beside the program, so that a test sees its own.</summary>
    Public Shared Function CleanOutput(ByVal folder As String) As String
        For Each f As String In IO.Directory.GetFiles(folder, "Data_*.csv").Concat(IO.Directory.GetFiles(folder, "0*.*"))
            IO.File.Delete(f)
        Next
        Return folder
    End Function

    Private Sub watcher_Tick(ByVal sender As Object, ByVal e As EventArgs) Handles watcher.Tick
        For Each box As Form In Application.OpenForms.Cast(Of Form).ToArray()
            If box.GetType().Name <> "MessageBoxForm" OrElse Not answered.Add(box) Then Continue For
            Dim text As Object = box.GetType().GetField("msgbox_text", BindingFlags.NonPublic Or BindingFlags.Instance).GetValue(box)
            SyncLock Boxes
                Boxes.Add(box.Text & "|" & CStr(text))
            End SyncLock
            box.Invoke(Sub() box.DialogResult = Answer)
        Next
    End Sub

    ''' <summary>Lets the window work until the condition holds; False after 30 seconds.</summary>
    Public Function WaitUntil(ByVal condition As Func(Of Boolean)) As Boolean
        Dim deadline As DateTime = DateTime.Now.AddSeconds(30)
        Do Until condition()
            If DateTime.Now > deadline Then Return False
            Application.DoEvents()
            Thread.Sleep(10)
        Loop
        Return True
    End Function

    Public Sub Dispose() Implements IDisposable.Dispose
        watcher.Dispose()
        IO.Directory.Delete(Hopper, True)
    End Sub

End Class
