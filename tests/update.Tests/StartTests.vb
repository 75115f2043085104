''' <summary>
''' Starts update.exe in a fresh folder holding only an empty RestoConcept.exe and no registry
''' values. It checks that the cloud window opens, that the defaults fdm 0, tablette 0 and MyName
''' RestoConcept are written to the registry, and that the pic folder is created.
''' </summary>
Public Class StartTests
    <Fact>
    Public Sub FirstStartOpensTheWindowAndWritesTheRegistryDefaults()
        Using Program As New RunningProgram("update.exe")
            File.WriteAllText(Path.Combine(Program.Folder, "RestoConcept.exe"), "")
            Program.Start()
            Assert.True(RunningProgram.WaitFor(Function() RunningProgram.Window("UPDATE RESTOCONCEPT FROM CLOUD") <> ""))
            ' Mono writes its registry to disk a few seconds after a change
            Assert.True(RunningProgram.WaitFor(Function() Program.Registry("fdm", RunningProgram.Microsoft) = "0" AndAlso Program.Registry("tablette") = "0"))
            Assert.Equal("RestoConcept", Program.Registry("MyName"))
            Assert.True(Directory.Exists(Path.Combine(Program.Folder, "C:/wamp/www/pic")))
        End Using
    End Sub
End Class
