''' <summary>The product switch and the publish on closing.</summary>
Public Class WindowTests
    <Fact>
    Public Sub RetailConceptStoresMyNameAndRestartsOnItsTable()
        Using Web As New WebFolder("RestoConcept.exe", "RetailConcept.exe"), Program As New RunningProgram("update.exe")
            Program.Registry("ConnexionSql") = RunningProgram.Cloud
            Program.Registry("MyName") = "RestoConcept"
            Program.Start()
            Assert.True(RunningProgram.WaitFor(Function() RunningProgram.Window("UPDATE RESTOCONCEPT FROM CLOUD") <> ""))
            ' The click at 748, 12 switches the product. The new window title, the fetched
            ' RetailConcept.exe and the stored MyName all confirm it.
            RunningProgram.Click("UPDATE RESTOCONCEPT", 748, 12)
            Assert.True(RunningProgram.WaitFor(Function() RunningProgram.Window("UPDATE RETAILCONCEPT FROM CLOUD") <> ""))
            Assert.True(RunningProgram.WaitFor(Function() File.Exists(Path.Combine(Program.Folder, "RetailConcept.exe"))))
            Assert.Equal("RetailConcept", Program.Registry("MyName"))
        End Using
    End Sub

    ''' <summary>
    ''' The database is unreachable and the files to publish have distinct contents. After the
    ''' program closes, the result lists each published file as "name=content", sorted, or nothing
    ''' if the folder was never made.
    ''' </summary>
    Private Shared Function CloseAndList(ByVal Tablette As String) As String()
        Using Program As New RunningProgram("update.exe")
            Program.Registry("ConnexionSql") = RunningProgram.Cloud & ";Port=1"
            Program.Registry("tablette") = Tablette
            For Each Name In {"BE", "DE", "EN", "ES", "FR", "IT", "MY", "ND", "OR", "TU"}
                File.WriteAllText(Path.Combine(Program.Folder, Name & ".ini"), Name)
            Next
            File.WriteAllText(Path.Combine(Program.Folder, "RestoConcept_Tablette.exe"), "tablet")
            File.WriteAllText(Path.Combine(Program.Folder, "RestoConcept.exe"), "master")
            Program.Start()
            Assert.True(RunningProgram.WaitFor(Function() RunningProgram.Window(" FROM ") <> ""))
            If Tablette = "0" Then ' the unreachable cloud's message box comes first
                Assert.True(RunningProgram.WaitFor(Function() RunningProgram.Window("^update$") <> ""))
                ' The message box has to be dismissed before the main window can be closed.
                RunningProgram.Tool("xdotool", "search --name ""^update$"" windowactivate --sync key Return")
            End If
            ' wmctrl -c asks the window to close, so the program's closing code runs instead of it
            ' being killed.
            RunningProgram.Tool("wmctrl", "-c UPDATE")
            Assert.True(RunningProgram.WaitFor(Function() Not Program.Running))
            Dim Published = Path.Combine(Program.Folder, "C:/wamp/www/pic")
            If Not Directory.Exists(Published) Then Return {}
            Return Directory.GetFiles(Published).Select(Function(f) Path.GetFileName(f) & "=" & File.ReadAllText(f)).OrderBy(Function(n) n, StringComparer.Ordinal).ToArray()
        End Using
    End Function

    <Fact>
    Public Sub ClosingPublishesTheLanguagesAndProgramsUnlessOnATablet()
        ' Off a tablet, each language file and both programs are published with their own
        ' contents, while on a tablet nothing is published.
        Assert.Equal({"BE.ini=BE", "DE.ini=DE", "EN.ini=EN", "ES.ini=ES", "FR.ini=FR", "IT.ini=IT", "MY.ini=MY", "ND.ini=ND",
                      "OR.ini=OR", "RestoConcept.exe=master", "RestoConcept_Tablette.exe=tablet", "TU.ini=TU"}, CloseAndList("0"))
        Assert.Empty(CloseAndList("1"))
    End Sub
End Class
