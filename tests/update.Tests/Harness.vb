Imports System.Net

<Assembly: CollectionBehavior(DisableTestParallelization:=True)>

''' <summary>The built program, copied under the name a job needs into a folder of its own, which is also its HOME
''' (so Mono keeps its registry there).</summary>
Public Class RunningProgram
    Implements IDisposable

    ''' <summary>
    ''' Registry keys are relative to Mono's CurrentUser folder, and Database is Registry's default
    ''' key.
    ''' </summary>
    Public Const Database = "software/restoconcept/database"
    Public Const Microsoft = "software/microsoft"
    Public Const Cloud = "Database=update;Data Source=localhost;User Id=reader;Password=reader;Connection Timeout=5"
    ''' <summary>
    ''' A unique folder per instance; Start also makes it the program's HOME.
    ''' </summary>
    Public ReadOnly Folder As String = Path.Combine(Path.GetTempPath(), "update-" & Guid.NewGuid().ToString("N"))
    Private ReadOnly ExeName As String

    ''' <summary>
    ''' The config is renamed along with the exe so the runtime still pairs them under ExeName.
    ''' </summary>
    Public Sub New(ByVal ExeName As String)
        Me.ExeName = ExeName
        Directory.CreateDirectory(Folder)
        Dim Built = AppDomain.CurrentDomain.BaseDirectory
        For Each f In Directory.GetFiles(Built, "*.dll")
            File.Copy(f, Path.Combine(Folder, Path.GetFileName(f)))
        Next
        File.Copy(Path.Combine(Built, "update.exe"), Path.Combine(Folder, ExeName))
        File.Copy(Path.Combine(Built, "update.exe.config"), Path.Combine(Folder, ExeName & ".config"))
    End Sub

    ''' <summary>
    ''' Values are kept in Mono's values.xml for each key. The getter returns the first matching
    ''' value, or Nothing when no file exists. The setter appends without removing, so a second Set
    ''' leaves the earlier value first.
    ''' </summary>
    Public Property Registry(ByVal Name As String, Optional ByVal Key As String = Database) As String
        Get
            Dim Values = RegistryFile(Key)
            If Not File.Exists(Values) Then Return Nothing
            Return XDocument.Load(Values).Root.Elements("value").Where(Function(v) v.@name = Name).Select(Function(v) v.Value).FirstOrDefault()
        End Get
        Set(ByVal Value As String)
            Dim Values = RegistryFile(Key)
            Directory.CreateDirectory(Path.GetDirectoryName(Values))
            Dim Doc = If(File.Exists(Values), XDocument.Load(Values), New XDocument(<values/>))
            Doc.Root.Add(<value name=<%= Name %> type="string"><%= Value %></value>)
            Doc.Save(Values)
        End Set
    End Property

    Private Function RegistryFile(ByVal Key As String) As String
        ' For example, key "software/microsoft" maps to
        ' Folder/.mono/registry/CurrentUser/software/microsoft/values.xml.
        Return Path.Combine(Folder, ".mono/registry/CurrentUser", Key, "values.xml")
    End Function

    ''' <summary>Whether the file Name, under the program's folder, holds Data.</summary>
    Public Function Holds(ByVal Name As String, ByVal Data As Byte()) As Boolean
        Dim Target = Path.Combine(Folder, Name)
        Return File.Exists(Target) AndAlso File.ReadAllBytes(Target).SequenceEqual(Data)
    End Function

    ''' <summary>The program shows its error in a message box (titled "update"), goes on running and fetches nothing.</summary>
    Public Sub AssertShowsAnErrorAndFetchesNothing(ByVal Web As WebFolder)
        Assert.True(WaitFor(Function() Window("^update$") <> ""))
        Assert.True(Running)
        Assert.Empty(Web.Requests)
    End Sub

    Public Sub Start()
        ' HOME set to Folder puts Mono's registry under Folder, and MONO_IOMAP=all asks Mono to
        ' map Windows-style paths.
        Dim Info As New ProcessStartInfo("mono", Path.Combine(Folder, ExeName)) With {.WorkingDirectory = Folder, .UseShellExecute = False}
        Info.EnvironmentVariables("HOME") = Folder
        Info.EnvironmentVariables("MONO_IOMAP") = "all"
        Process.Start(Info)
    End Sub

    Public ReadOnly Property Running As Boolean
        Get
            ' pgrep -f matches whole command lines, and the exe path contains Folder.
            Return Tool("pgrep", "-f " & Folder) <> ""
        End Get
    End Property

    ''' <summary>The id of the window whose title holds Title, or "".</summary>
    Public Shared Function Window(ByVal Title As String) As String
        ' Tool trims its output, so no match yields "", and several matches keep only the first
        ' id.
        Return Tool("xdotool", "search --name """ & Title & """").Split(ChrW(10))(0)
    End Function

    ''' <summary>Clicks (twice for a double-click) at X, Y inside the window whose title holds Title.</summary>
    Public Shared Sub Click(ByVal Title As String, ByVal X As Integer, ByVal Y As Integer, Optional ByVal Times As Integer = 1)
        ' The position is relative to the window, and button 1 is clicked Times times, 100 ms
        ' apart.
        Tool("xdotool", "mousemove --window " & Window(Title) & " " & X & " " & Y & " click --repeat " & Times & " --delay 100 1")
    End Sub

    Public Shared Function Tool(ByVal Name As String, ByVal Arguments As String) As String
        ' Standard output is read to the end before WaitForExit, so a full pipe cannot stall the
        ' child.
        Dim Info As New ProcessStartInfo(Name, Arguments) With {.UseShellExecute = False, .RedirectStandardOutput = True}
        Using p = Process.Start(Info)
            Dim Output = p.StandardOutput.ReadToEnd()
            p.WaitForExit()
            Return Output.Trim()
        End Using
    End Function

    ''' <summary>Waits until Condition holds, pumping this thread's messages; returns whether it held in time.</summary>
    Public Shared Function WaitFor(ByVal Condition As Func(Of Boolean), Optional ByVal Seconds As Integer = 40) As Boolean
        ' The condition is checked before any sleep, so one that already holds returns at once.
        ' DoEvents runs callbacks posted to this thread.
        Dim Timer = Stopwatch.StartNew()
        While Not Condition()
            If Timer.Elapsed.TotalSeconds > Seconds Then Return False
            Application.DoEvents()
            Threading.Thread.Sleep(100)
        End While
        Return True
    End Function

    Public Sub Dispose() Implements IDisposable.Dispose
        ' The process is killed by its command line, then the folder is deleted after up to 5
        ' seconds of waiting.
        Tool("pkill", "-9 -f " & Folder)
        WaitFor(Function() Not Running, 5)
        Directory.Delete(Folder, True)
    End Sub
End Class

''' <summary>A web folder for a test: serves Files as http://localhost/pic/NAME, honours Range, and logs each request
''' ("NAME RANGE").</summary>
Public Class WebFolder
    Implements IDisposable

    ''' <summary>
    ''' These collections are concurrent because Serve runs on listener threads while tests change
    ''' Files and read Requests.
    ''' </summary>
    Public ReadOnly Files As New Concurrent.ConcurrentDictionary(Of String, Byte())
    ''' <summary>
    ''' A request without Range is logged as "NAME " with a trailing space.
    ''' </summary>
    Public ReadOnly Requests As New Concurrent.ConcurrentQueue(Of String)
    Public Slow As Boolean
    Private ReadOnly Listener As New HttpListener()

    Public Sub New(ParamArray Names() As String)
        For Each Name In Names
            Files(Name) = Text.Encoding.UTF8.GetBytes("content of " & Name)
        Next
        Listener.Prefixes.Add("http://localhost:80/pic/")
        Listener.Start()
        ' Only one context is pending at a time, and Serve re-arms the listener after each.
        Listener.BeginGetContext(AddressOf Serve, Nothing)
    End Sub

    Public Shared Function Url(ByVal Name As String) As String
        Return "http://localhost/pic/" & Name
    End Function

    ''' <summary>The names requested, each once, sorted.</summary>
    Public Function Requested() As String()
        ' For example, "big.bin bytes=100-" and "big.bin " both reduce to "big.bin".
        Return Requests.Select(Function(r) r.Split(" "c)(0)).Distinct().OrderBy(Function(n) n, StringComparer.Ordinal).ToArray()
    End Function

    Private Sub Serve(ByVal Result As IAsyncResult)
        Dim Context As HttpListenerContext
        Try
            Context = Listener.EndGetContext(Result)
            ' Re-arming before serving lets requests overlap. EndGetContext throws once Dispose
            ' has closed the listener.
            Listener.BeginGetContext(AddressOf Serve, Nothing)
        Catch
            Return ' stopped
        End Try
        ' Escaped names are unescaped so they match the keys in Files.
        Dim Name = Uri.UnescapeDataString(Context.Request.Url.AbsolutePath.Substring("/pic/".Length))
        Dim Range = Context.Request.Headers("Range")
        Requests.Enqueue(Name & " " & Range)
        Dim Data As Byte() = Nothing
        Try
            Using Response = Context.Response
                If Not Files.TryGetValue(Name, Data) Then
                    Response.StatusCode = 404
                    Return
                End If
                ' Only open ranges are parsed: "bytes=1000-" gives 1000.
                Dim Start = If(Range Is Nothing, 0, CInt(Range.Substring("bytes=".Length).TrimEnd("-"c)))
                If Range IsNot Nothing Then
                    ' Asking from the length or beyond gets 416, which the downloader treats as a
                    ' whole file.
                    If Start >= Data.Length Then
                        Response.StatusCode = 416
                        Return
                    End If
                    Response.StatusCode = 206
                    ' For 2,000,000 bytes from 1000 this sends "bytes 1000-1999999/2000000".
                    Response.AddHeader("Content-Range", "bytes " & Start & "-" & (Data.Length - 1) & "/" & Data.Length)
                End If
                Response.ContentLength64 = Data.Length - Start
                For Offset = Start To Data.Length - 1 Step 65536
                    ' Writing in 64 KiB chunks with a 100 ms pause each when Slow is set lets a
                    ' download be caught partway.
                    Response.OutputStream.Write(Data, Offset, Math.Min(65536, Data.Length - Offset))
                    If Slow Then Threading.Thread.Sleep(100)
                Next
            End Using
        Catch ' the client went away
        End Try
    End Sub

    Public Sub Dispose() Implements IDisposable.Dispose
        Listener.Close()
    End Sub
End Class
