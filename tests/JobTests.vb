Imports System.IO
Imports System.Reflection
Imports System.Text
Imports System.Threading
Imports WindowsApplication4
Imports Xunit

' The four jobs as a user meets them: the program started through its own Main, files dropped on Panel1.
Public Class JobTests
    Implements IDisposable

    ''' <summary>
    ''' Shared, so Main runs once and every test in the class drives the same Form1; if no window
    ''' shows within the wait, it is Nothing and each test fails on it.
    ''' </summary>
    Private Shared ReadOnly Window As Form = StartProgram()
    ''' <summary>
    ''' An instance field, so every test gets a new JobTests and its own empty temporary folder,
    ''' which Dispose removes with all it holds.
    ''' </summary>
    Private ReadOnly Folder As String = Path.Combine(Path.GetTempPath(), Path.GetRandomFileName())

    ''' <summary>
    ''' The lines are joined with vbLf only, and the second Position has extra spaces, so the copy
    ''' must split and parse lines rather than match text exactly.
    ''' </summary>
    Private Const Cab As String = "SIMISA@@@@@@@@@@JINX0h0t______" & vbLf & "Tr_CabViewFile (" & vbLf &
        vbTab & "Position ( 1.5 2 -3 )" & vbLf & vbTab & "Direction ( 5 30 0 )" & vbLf &
        vbTab & "Position (  -4  0.5 6 )" & vbLf & vbTab & "Direction ( 0 -90 0 )" & vbLf &
        vbTab & "EngineData ( cab )" & vbLf & vbTab & "Position ( 7 8 9 )" & vbLf & vbTab & "Direction ( 0 45 0 )" & vbLf & ")"
    ''' <summary>
    ''' The expected copy of Cab: before EngineData each Position has x and z negated and
    ''' single-spaced (1.5 2 -3 becomes -1.5 2 3), and each Direction's middle angle moves 180
    ''' further from zero (30 to 210, -90 to -270); from EngineData on, lines are copied unchanged.
    ''' </summary>
    Private Shared ReadOnly Mirrored As String() = {"SIMISA@@@@@@@@@@JINX0h0t______", "Tr_CabViewFile (",
        vbTab & "Position ( -1.5 2 3 )", vbTab & "Direction ( 5 210 0 )",
        vbTab & "Position ( 4 0.5 -6 )", vbTab & "Direction ( 0 -270 0 )",
        vbTab & "EngineData ( cab )", vbTab & "Position ( 7 8 9 )", vbTab & "Direction ( 0 45 0 )", ")"}

    Public Sub New()
        Directory.CreateDirectory(Folder)
    End Sub

    Public Sub Dispose() Implements IDisposable.Dispose
        Directory.Delete(Folder, True)
    End Sub

    ' Runs the program's Main, in which My.Application makes Form1, and waits for its window.
    Private Shared Function StartProgram() As Form
        Dim program As New Thread(Sub()
                                      Try
                                          ' The entry point takes a String() of arguments, so an
                                          ' empty array is wrapped as its one parameter.
                                          GetType(Form1).Assembly.EntryPoint.Invoke(Nothing, {New String() {}})
                                      Catch ex As TargetInvocationException
                                          Console.Error.WriteLine(ex.InnerException)
                                      End Try
                                  End Sub)
        ' A background thread, so the program's message loop does not keep the test process alive
        ' after the tests end.
        program.IsBackground = True
        program.Start()
        ' Polls up to 300 times at 100 ms, about 30 seconds in all, for a visible form.
        For i = 1 To 300
            If Application.OpenForms.Count > 0 AndAlso Application.OpenForms(0).Visible Then Return Application.OpenForms(0)
            Thread.Sleep(100)
        Next
        Return Nothing
    End Function

    ' Drags the file onto Panel1 as Windows Forms does: DragEnter, then DragDrop. A Warning dialog is
    ' answered with the given button. Returns whether one was shown.
    Private Function Drop(ByVal file As String, Optional ByVal answer As String = "Cancel") As Boolean
        Dim warned = False
        ' The effect starts as None, so the check after the drop shows that DragEnter itself
        ' allowed the drop.
        Dim e As New DragEventArgs(New DataObject(DataFormats.FileDrop, New String() {file}), 0, 0, 0, DragDropEffects.All, DragDropEffects.None)
        Window.Invoke(Sub()
                          ' The Warning dialog is modal and opened inside OnDragDrop, so this
                          ' UI-thread timer is what answers it; it ticks while the dialog runs its
                          ' own message loop.
                          Dim clicker As New Windows.Forms.Timer With {.Interval = 100}
                          AddHandler clicker.Tick, Sub()
                                                       Dim dialog = Application.OpenForms.Cast(Of Form).FirstOrDefault(Function(f) f.Text = "Warning")
                                                       If dialog Is Nothing Then Return
                                                       clicker.Stop()
                                                       warned = True
                                                       dialog.Controls.OfType(Of Button).First(Function(b) b.Text = answer).PerformClick()
                                                   End Sub
                          clicker.Start()
                          Dim panel = Window.Controls("Panel1")
                          Try
                              For Each raise In {"OnDragEnter", "OnDragDrop"}
                                  ' The handlers are raised by reflection, so an exception from
                                  ' the program arrives wrapped in TargetInvocationException, and
                                  ' Window.Invoke passes it on to the caller.
                                  GetType(Control).GetMethod(raise, BindingFlags.NonPublic Or BindingFlags.Instance).Invoke(panel, {e})
                              Next
                          Finally
                              clicker.Dispose()
                          End Try
                      End Sub)
        ' Window.Invoke blocks until the drop has finished, so e.Effect and warned are final here.
        Assert.Equal(DragDropEffects.All, e.Effect)
        Return warned
    End Function

    Private Function CabFile(ByVal name As String) As String
        Dim file = Path.Combine(Folder, name)
        ' Encoding.Unicode writes UTF-16 with a byte order mark, as the program's output is
        ' expected to have.
        IO.File.WriteAllText(file, Cab, Encoding.Unicode)
        Return file
    End Function

    <Fact>
    Public Sub StartOpensTheYellowDropBox()
        Assert.IsType(Of Form1)(Window)
        Window.Invoke(Sub()
                          Assert.Equal("MSTSbin _rv.cvf Creator", Window.Text)
                          Assert.Equal(Color.Yellow, Window.BackColor)
                          Assert.True(Window.Controls("Panel1").AllowDrop)
                      End Sub)
    End Sub

    <Fact>
    Public Sub DroppedCvfGetsMirroredRvCopyUpToEngineData()
        Assert.False(Drop(CabFile("cab.cvf")))
        Dim rv = Path.Combine(Folder, "cab_rv.cvf")
        Assert.Equal(New Byte() {&HFF, &HFE}, IO.File.ReadAllBytes(rv).Take(2))
        Assert.Equal(Mirrored, IO.File.ReadAllLines(rv, Encoding.Unicode))
        ' A value that is not a number stops the copy, and leaves neither file open.
        Dim bad = Path.Combine(Folder, "bad.cvf")
        IO.File.WriteAllText(bad, Cab.Replace("-4", "x"), Encoding.Unicode)
        ' Cab's only "-4" is turned into "x", so parsing fails midway through the copy.
        Assert.Throws(Of TargetInvocationException)(Sub() Drop(bad))
        ' Opening with FileShare.None fails if any handle is still open, and FileMode.Open also
        ' requires that the copy had been created before the failure.
        For Each file In {bad, Path.Combine(Folder, "bad_rv.cvf")}
            IO.File.Open(file, FileMode.Open, FileAccess.ReadWrite, FileShare.None).Close()
        Next
    End Sub

    <Fact>
    Public Sub DroppedFileThatIsNotCvfWritesNothing()
        Dim file = CabFile("cab.txt")
        Assert.False(Drop(file))
        ' Only the dropped file is present, so no _rv copy was made for a .txt name.
        Assert.Equal({file}, Directory.GetFiles(Folder))
    End Sub

    <Fact>
    Public Sub ExistingRvFileIsOverwrittenOnlyOnOk()
        Dim rv = Path.Combine(Folder, "cab_rv.cvf")
        ' A copy already in place makes the drop raise the Warning dialog before anything is
        ' written.
        IO.File.WriteAllText(rv, "old")
        Dim file = CabFile("cab.cvf")
        Assert.True(Drop(file, "Cancel"))
        Assert.Equal("old", IO.File.ReadAllText(rv))
        Assert.True(Drop(file, "OK"))
        Assert.Equal(Mirrored, IO.File.ReadAllLines(rv, Encoding.Unicode))
    End Sub
End Class
