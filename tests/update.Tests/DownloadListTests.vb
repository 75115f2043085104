''' <summary>The download list, and the form's buttons that act on its rows (the form is not shown, so
''' nothing reads the cloud).</summary>
Public Class DownloadListTests
    Implements IDisposable

    ''' <summary>
    ''' A new folder is used per test instance, and Dispose deletes it.
    ''' </summary>
    Private ReadOnly Folder As String = Path.Combine(Path.GetTempPath(), "list-" & Guid.NewGuid().ToString("N"))
    Private ReadOnly Web As New WebFolder()
    Private ReadOnly Form As download_picture

    Public Sub New()
        ' Posting BackgroundWorker events to this thread lets WaitFor's DoEvents run the list's
        ' handlers.
        Threading.SynchronizationContext.SetSynchronizationContext(New WindowsFormsSynchronizationContext())
        Form = New download_picture()
        ' The data is 2,000,000 bytes, about 31 chunks of 64 KiB. With Slow set, each chunk adds
        ' 100 ms, which gives time to pause partway.
        Web.Files("big.bin") = Enumerable.Range(0, 2000000).Select(Function(i) CByte(i Mod 251)).ToArray()
        Web.Slow = True
    End Sub

    Private Function Download(ByVal Name As String) As ListViewItem
        Form.ListViewExtended1.StartDownload(WebFolder.Url(Name), Path.Combine(Folder, Name))
        ' Row text is relative to StartupPath, so the row is matched by its ending.
        Return Form.ListViewExtended1.Items.Cast(Of ListViewItem).Single(Function(r) r.Text.EndsWith(Name))
    End Function

    <Fact>
    Public Sub PauseAllKeepsWhatArrivedAndResumeAllEndsTheFileWithARangeRequest()
        Dim Row = Download("big.bin")
        ' A " / " state means at least one progress report, so some bytes were already written
        ' before the pause.
        Assert.True(RunningProgram.WaitFor(Function() Row.SubItems(2).Text.Contains(" / ")))
        Form.btnPauseAll.PerformClick()
        Assert.True(RunningProgram.WaitFor(Function() Row.SubItems(2).Text = "Paused"))
        Dim Kept = New FileInfo(Path.Combine(Folder, "big.bin")).Length
        Assert.InRange(Kept, 1, Web.Files("big.bin").Length - 1)

        Web.Slow = False
        Form.btnResumeAll.PerformClick()
        Assert.True(RunningProgram.WaitFor(Function() Row.SubItems(2).Text.StartsWith("Completed")))
        Assert.Equal("100 %", Row.SubItems(1).Text)
        Assert.Equal(Web.Files("big.bin"), File.ReadAllBytes(Path.Combine(Folder, "big.bin")))
        ' The resume must send a Range that starts exactly at the bytes that were kept.
        Assert.Contains("big.bin bytes=" & Kept & "-", Web.Requests)

        ' the file is whole: the server answers 416 and the file stays
        Form.btnResumeAll.PerformClick()
        ' The Range now equals the file length, so the server answers 416 and the worker ends
        ' without touching the file.
        Assert.True(RunningProgram.WaitFor(Function() Not CType(Row.Tag, DownloadFileAsyncExtended).IsBusy))
        Assert.Contains("big.bin bytes=" & Web.Files("big.bin").Length & "-", Web.Requests)
        Assert.StartsWith("Completed", Row.SubItems(2).Text)
        Assert.Equal(Web.Files("big.bin"), File.ReadAllBytes(Path.Combine(Folder, "big.bin")))
    End Sub

    <Fact>
    Public Sub AMissingFileShowsItsErrorInItsRow()
        Dim Row = Download("missing.bin")
        Assert.True(RunningProgram.WaitFor(Function() Row.SubItems(2).Text.Contains("404")))
    End Sub

    <Fact>
    Public Sub RemoveDropsTheSelectedRowsAndRemoveAllTheRest()
        Web.Files("other.bin") = Web.Files("big.bin")
        Dim First = Download("big.bin")
        ' This is the first worker, which the third Download replaces.
        Dim Stopped As DownloadFileAsyncExtended = First.Tag
        ' the same path again: its row stops and goes again
        Dim Rows = {First, Download("other.bin"), Download("big.bin")}
        ' Downloading big.bin again reuses its row, so there are two rows, not three.
        Assert.Equal(2, Form.ListViewExtended1.Items.Count)
        Dim Downloaders = Rows.Select(Function(r) CType(r.Tag, DownloadFileAsyncExtended)).Concat({Stopped}).ToArray()

        Assert.False(Form.btnRemove.Enabled)
        Assert.NotEqual(IntPtr.Zero, Form.ListViewExtended1.Handle) ' a list without a handle raises no selection event
        Rows(1).Selected = True
        Assert.True(Form.btnRemove.Enabled)
        Form.btnRemove.PerformClick()
        Assert.Equal({Rows(0)}, Form.ListViewExtended1.Items.Cast(Of ListViewItem))
        Form.btnRemoveAll.PerformClick()
        Assert.Empty(Form.ListViewExtended1.Items)
        Assert.True(RunningProgram.WaitFor(Function() Downloaders.All(Function(d) Not d.IsBusy)))
        ' Exactly one big.bin request means the replacing worker never sent its own request before
        ' the rows were removed.
        Assert.Single(Web.Requests.Where(Function(r) r.StartsWith("big.bin")))
    End Sub

    Public Sub Dispose() Implements IDisposable.Dispose
        Form.Dispose()
        Web.Dispose()
        If Directory.Exists(Folder) Then Directory.Delete(Folder, True)
    End Sub
End Class
