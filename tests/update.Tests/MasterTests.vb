''' <summary>The tablet's and the pictures' update from the master's web folder (and, for pictures,
''' its database of stubs/master.sql).</summary>
Public Class MasterTests
    ''' <summary>
    ''' Every value is written before Start so the program reads them at launch.
    ''' </summary>
    Private Shared Function Master(ByVal ExeName As String, ByVal Tablette As String, ByVal Password As String) As RunningProgram
        Dim Program As New RunningProgram(ExeName)
        Program.Registry("tablette") = Tablette
        Program.Registry("DataSource") = "localhost"
        Program.Registry("InitialCatalog") = "master"
        Program.Registry("user_host") = "master"
        Program.Registry("psw_host") = Password
        Program.Registry("myshop") = "1"
        Program.Start()
        Return Program
    End Function

    <Fact>
    Public Sub TheTabletFetchesItsListFromTheMaster()
        ' With tablette "1" and an empty password, all fifteen files must arrive byte for byte.
        Dim Names = {"BE.ini", "DE.ini", "EN.ini", "ES.ini", "FR.ini", "IT.ini", "MY.ini", "ND.ini", "OR.ini", "TU.ini",
                     "ListModePaid.ini", "RestoConcept_Tablette.exe", "RestoConcept.exe", "tpe.exe", "updatepic.exe"}
        Using Web As New WebFolder(Names), Program = Master("update.exe", "1", "")
            For Each Name In Names
                Assert.True(RunningProgram.WaitFor(Function() Program.Holds(Name, Web.Files(Name))), Name)
            Next
            Assert.NotEqual("", RunningProgram.Window("UPDATE FROM RESTOCONCEPT MASTER"))
        End Using
    End Sub

    <Fact>
    Public Sub UpdatepicFetchesEachPictureAndMessageOnce()
        ' The set includes a name with a colon, so the name must travel intact.
        Dim Pictures = {"Dessert.jpeg", "Drinks.jpeg", "Formula:Pizza.jpeg", "Pizza.jpeg"}
        Dim Messages = {"hello.txt", "promo.txt"}
        Using Web As New WebFolder(Pictures.Concat(Messages).Concat({"Other.jpeg", "other.txt"}).ToArray()),
              Program = Master("updatepic.exe", "0", "ncrpjp") ' "master" as sCrypterXOR writes it
            ' Pictures land under TreeView/ and messages under MSG/, while the web folder serves
            ' bare names.
            For Each Name In Pictures.Select(Function(n) "TreeView/" & n).Concat(Messages.Select(Function(n) "MSG/" & n))
                Assert.True(RunningProgram.WaitFor(Function() Program.Holds(Name, Web.Files(Path.GetFileName(Name)))), Name)
            Next
            Threading.Thread.Sleep(1000)
            ' Requests are trimmed but not deduplicated, so each picture and message is fetched
            ' exactly once. Other.jpeg and other.txt must never be asked for.
            Assert.Equal(Pictures.Concat(Messages).OrderBy(Function(n) n, StringComparer.Ordinal), Web.Requests.Select(Function(r) r.Trim()).OrderBy(Function(n) n, StringComparer.Ordinal))
        End Using
    End Sub

    <Fact>
    Public Sub AWrongPasswordEndsInAMessageBox()
        ' Nothing is served, and the wrong password must still end in the error box.
        Using Web As New WebFolder(), Program = Master("updatepic.exe", "0", "wrong")
            Program.AssertShowsAnErrorAndFetchesNothing(Web)
        End Using
    End Sub
End Class
