''' <summary>The cloud update, the cloud setup and Start Download against the cloud database of stubs/cloud.sql, and the
''' double-click on their rows.</summary>
Public Class CloudTests
    ''' <summary>
    ''' The registry values are written before Start so the program reads them at launch. The
    ''' defaults give the RestoConcept product with fdm off.
    ''' </summary>
    Private Shared Function Cloud(ByVal ExeName As String, Optional ByVal MyName As String = "RestoConcept", Optional ByVal Fdm As String = "0") As RunningProgram
        Dim Program As New RunningProgram(ExeName)
        Program.Registry("ConnexionSql") = RunningProgram.Cloud
        Program.Registry("MyName") = MyName
        Program.Registry("fdm", RunningProgram.Microsoft) = Fdm
        Program.Start()
        Return Program
    End Function

    ''' <summary>
    ''' Each file must first hold the served bytes. After a one-second wait for late requests, the
    ''' set of distinct names requested must equal Names exactly, so fetching any extra file fails.
    ''' </summary>
    Private Shared Sub AssertArrive(ByVal Program As RunningProgram, ByVal Web As WebFolder, ParamArray Names() As String)
        For Each Name In Names
            Assert.True(RunningProgram.WaitFor(Function() Program.Holds(Name, Web.Files(Name))), Name)
        Next
        Threading.Thread.Sleep(1000)
        Assert.Equal(Names.OrderBy(Function(n) n, StringComparer.Ordinal), Web.Requested())
    End Sub

    <Fact>
    Public Sub UpdateTakesTheProductsUpdateRows()
        ' FR.ini and old.dll are served too, but a request for either one makes AssertArrive fail.
        Using Web As New WebFolder("RestoConcept.exe", "FR.ini", "old.dll"), Program = Cloud("update.exe")
            AssertArrive(Program, Web, "RestoConcept.exe")
            Assert.NotEqual("", RunningProgram.Window("UPDATE RESTOCONCEPT FROM CLOUD"))
        End Using
    End Sub

    <Fact>
    Public Sub SetupTakesEveryLiveRow()
        Using Web As New WebFolder("RestoConcept.exe", "FR.ini", "old.dll"), Program = Cloud("setup.exe")
            AssertArrive(Program, Web, "FR.ini", "RestoConcept.exe")
            Assert.NotEqual("", RunningProgram.Window("SETUP RESTOCONCEPT FROM CLOUD"))
        End Using
    End Sub

    ''' <summary>
    ''' The product name and the fdm flag together decide which file is fetched and which window
    ''' title appears.
    ''' </summary>
    <Theory>
    <InlineData("RetailConcept", "0", "RetailConcept.exe", "UPDATE RETAILCONCEPT FROM CLOUD")>
    <InlineData("RestoConcept", "1", "tpe.exe", "UPDATE FDM RESTOCONCEPT FROM CLOUD")>
    Public Sub TheProductAndFdmChooseTheTable(ByVal MyName As String, ByVal Fdm As String, ByVal Expected As String, ByVal Title As String)
        Using Web As New WebFolder(Expected, "RestoConcept.exe"), Program = Cloud("update.exe", MyName, Fdm)
            AssertArrive(Program, Web, Expected)
            Assert.NotEqual("", RunningProgram.Window(Title))
        End Using
    End Sub

    <Fact>
    Public Sub StartDownloadWithTheCodeInDomaineTakesEveryRow()
        Using Web As New WebFolder("RestoConcept.exe", "FR.ini", "old.dll"), Program = Cloud("update.exe")
            AssertArrive(Program, Web, "RestoConcept.exe")
            ' The clicks and the typed code use fixed window coordinates. Requests is never
            ' cleared, so the second AssertArrive also counts RestoConcept.exe from the first.
            RunningProgram.Click("UPDATE RESTOCONCEPT", 580, 513)
            RunningProgram.Tool("xdotool", "type 11111111111")
            RunningProgram.Click("UPDATE RESTOCONCEPT", 80, 12)
            AssertArrive(Program, Web, "FR.ini", "RestoConcept.exe", "old.dll")
        End Using
    End Sub

    <Fact>
    Public Sub DoubleClickFetchesTheRowsOwnUrlAgain()
        Using Web As New WebFolder("RestoConcept.exe", "FR.ini"), Program = Cloud("setup.exe")
            AssertArrive(Program, Web, "FR.ini", "RestoConcept.exe")
            ' the rows are sorted: FR.ini is the first, though read second
            Web.Files("FR.ini") = Text.Encoding.UTF8.GetBytes("new FR.ini")
            ' The click at 60, 59 lands on the first row. Only a fresh fetch can make the file
            ' hold the new bytes.
            RunningProgram.Click("SETUP RESTOCONCEPT", 60, 59, 2)
            Assert.True(RunningProgram.WaitFor(Function() Program.Holds("FR.ini", Web.Files("FR.ini"))))
        End Using
    End Sub

    <Fact>
    Public Sub AnUnreachableDatabaseShowsItsErrorAndLeavesTheProgramRunning()
        Using Web As New WebFolder("RestoConcept.exe"), Program As New RunningProgram("update.exe")
            ' Port 1 makes the database unreachable within the five-second connection timeout.
            Program.Registry("ConnexionSql") = RunningProgram.Cloud & ";Port=1"
            Program.Start()
            Assert.True(RunningProgram.WaitFor(Function() RunningProgram.Window(" FROM ") <> ""))
            Program.AssertShowsAnErrorAndFetchesNothing(Web)
        End Using
    End Sub
End Class
