Imports MySql.Data.MySqlClient

Public Class download_picture
    Dim boitenoir As Boolean = False

    ''' <summary>
    ''' Returns the stored MyName registry value. When the value is absent, it picks one of two
    ''' defaults and writes it back, so later reads skip the file check. The setter writes straight
    ''' to the registry, and Lecture reads the value on every call to choose its table.
    ''' </summary>
    Friend Property MyName() As String
        Get
            If My.Computer.Registry.GetValue("HKEY_CURRENT_USER\Software\RestoConcept\Database", "MyName", Nothing) Is Nothing Then
                Dim v As String = ""
                ' The path is relative, so this checks the current working directory, which is not
                ' always Application.StartupPath.
                If IO.File.Exists("RestoConcept.exe") Then
                    v = "RestoConcept"
                Else
                    v = "RetailConcept"
                End If

                My.Computer.Registry.SetValue("HKEY_CURRENT_USER\Software\RestoConcept\Database", "MyName", v)
                Return v
            Else

                ' The registry is read a second time here. A value that was deleted between the
                ' two reads would make ToString fail on Nothing.
                Return My.Computer.Registry.GetValue("HKEY_CURRENT_USER\Software\RestoConcept\Database", "MyName", Nothing).ToString
            End If
        End Get
        Set(ByVal value As String)
            My.Computer.Registry.SetValue("HKEY_CURRENT_USER\Software\RestoConcept\Database", "MyName", value)
        End Set
    End Property

    ''' <summary>
    ''' Returns the stored host password after passing it through sCrypterXOR. The setter stores the
    ''' given value without transforming it, so what a later Get returns is sCrypterXOR applied to
    ''' exactly what was Set. A missing value is created empty and returned as "", which sCrypterXOR
    ''' would leave unchanged anyway.
    ''' </summary>
    Friend Property psw_host() As String
        Get
            If My.Computer.Registry.GetValue("HKEY_CURRENT_USER\Software\RestoConcept\Database", "psw_host", Nothing) Is Nothing Then
                My.Computer.Registry.SetValue("HKEY_CURRENT_USER\Software\RestoConcept\Database", "psw_host", "")
                Return ""
            Else
                ' The transformed value feeds the connection strings built in DownloadPIC, so the
                ' stored text must be the form that yields the real password after this call.
                Return sCrypterXOR(My.Computer.Registry.GetValue("HKEY_CURRENT_USER\Software\RestoConcept\Database", "psw_host", Nothing).ToString)
            End If
        End Get
        Set(ByVal value As String)
            My.Computer.Registry.SetValue("HKEY_CURRENT_USER\Software\RestoConcept\Database", "psw_host", value)
        End Set
    End Property
    ''' <summary>
    ''' Maps each character to a 0..63 code with iCoderCar, XORs the code with the low five bits of
    ''' its 1-based position, then maps it back to a character. Example: "A" at position 1 gives
    ''' code 10, 10 Xor 1 = 11, and 11 + 55 = 66, which is "B". For characters in the 64-symbol set,
    ''' XOR with a value below 32 stays within 0..63, so applying the function twice restores the
    ''' input.
    ''' </summary>
    Public Function sCrypterXOR(ByVal sCle As String) As String
        Dim i As Integer, iCar As Integer, iCodeCar As Integer, iXOR As Integer
        ' Seeding the result with the input keeps the output the same length, so Mid$ replaces
        ' characters in place. An empty input skips the loop and comes back unchanged.
        sCrypterXOR = sCle

        ' parcourir jusqu'à Len(mot de passe) caractères du mot à coder
        For i = 1 To Len(sCle)
            ' transformer le caractère à coder en un nombre
            iCar = Asc(Mid$(sCle, i, 1))

            ' retourner un nombre représentant le caractère de la clé à l'endroit
            ' du caractère à coder (i)
            iCodeCar = iCoderCar(iCar, False)

            ' avec un OU exclusif, faire entrer dans la conversion la valeur i en
            ' tenant compte des 5 bits de poids faible (avec la longueur de code à 32)
            iXOR = iXORCar(iCodeCar, i)

            ' retourner un caractère qui remplacera celui de l’endroit i dans la chaîne
            iCar = iCoderCar(iXOR, True)

            ' insérer le nouveau caractère à la place du caractère à l'endroit désigné (i)
            Mid$(sCrypterXOR, i, 1) = Chr(iCar)
        Next
    End Function
    ''' <summary>
    ''' Mixes a character position into a code by XOR. The Select chooses how many low bits of
    ''' iNombre to keep from a code length, giving a 2-, 3-, 4-, 5- or 6-bit mask.
    ''' </summary>
    Public Function iXORCar(ByRef iCar As Integer, ByRef iNombre As Integer) As Integer
        ' renvoyer un code d'apparence aléatoire à chaque caractère du code ASCII
        ' de 32 possibilités pour chacun.
        Dim nLongueurCodeASCII As Integer = 32

        ' The length is fixed at 32, so the Case 32 To 63 branch is taken and only the low five
        ' bits of iNombre count. Position 33 therefore acts like position 1, because 33 And 31 =
        ' 1.
        Select Case nLongueurCodeASCII

            Case 2 To 7
                iXORCar = (iNombre And 3) Xor iCar
            Case 8 To 15
                iXORCar = (iNombre And 7) Xor iCar
            Case 16 To 31
                iXORCar = (iNombre And 15) Xor iCar
            Case 32 To 63
                iXORCar = (iNombre And 31) Xor iCar
            Case 64
                iXORCar = (iNombre And 63) Xor iCar

            Case Else
                iXORCar = iCar

        End Select

    End Function
    ''' <summary>
    ''' With bDecoder False, it maps a character code to a 0..63 value: digits to 0..9, "A".."Z" to
    ''' 10..35, "a".."z" to 36..61, "#" to 62 and "*" to 63. With bDecoder True, it applies the
    ''' reverse mapping. Examples: "z" (122) becomes 122 - 61 = 61, and 61 maps back to 122.
    ''' </summary>
    Public Function iCoderCar(ByRef iCodeCar As Integer, Optional ByRef bDecoder As Boolean = False) As Integer
        If Not bDecoder Then
            ' prendre chaque caractère de la clé pour retourner une valeur spécifique
            Select Case iCodeCar

                Case 48 To 57
                    iCoderCar = iCodeCar - 48

                Case 65 To 90
                    iCoderCar = iCodeCar - 55

                Case 97 To 122
                    iCoderCar = iCodeCar - 61

                Case 35 'caractère #
                    iCoderCar = 62

                Case 42 'caractère *
                    iCoderCar = 63

                Case Else
                    ' Codes outside the 64-symbol set pass through unchanged, so they are not
                    ' confined to 0..63 before the XOR step.
                    iCoderCar = iCodeCar

            End Select

        Else
            ' prendre chaque caractère de la clé pour retourner un caractère spécifique
            Dim CaractereDeLaCle As Integer = iCodeCar

            ' Reverse mapping: each 0..63 range is shifted back by the same offset the forward
            ' branch subtracted. Values above 63 are returned as they are.
            Select Case CaractereDeLaCle

                Case 0 To 9
                    iCoderCar = CaractereDeLaCle + 48

                Case 10 To 35 ' Dans le code ASCII, les lettres de A à Z tombent dans cette tranche
                    iCoderCar = CaractereDeLaCle + 55

                Case 36 To 61 ' Dans le code ASCII, les caractères en miniscules sont de 97 à 122
                    iCoderCar = CaractereDeLaCle + 61

                Case 62 ' Dans le code ASCII, le 35 correspond au #
                    iCoderCar = 35

                Case 63 ' Dans le code ASCII, le 42 correspond à l'étoile (astérisque)
                    iCoderCar = 42

                Case Else
                    ' Any value the forward branch did not produce, such as a Case Else
                    ' pass-through after XOR, lands here or in one of the ranges above.
                    iCoderCar = CaractereDeLaCle

            End Select

        End If

    End Function

    ''' <summary>
    ''' User name for the database connection built in DownloadPIC. A missing value is created empty
    ''' and returned as "".
    ''' </summary>
    Friend Property user_host() As String
        Get
            If My.Computer.Registry.GetValue("HKEY_CURRENT_USER\Software\RestoConcept\Database", "user_host", Nothing) Is Nothing Then
                My.Computer.Registry.SetValue("HKEY_CURRENT_USER\Software\RestoConcept\Database", "user_host", "")
                Return ""
            Else
                Return My.Computer.Registry.GetValue("HKEY_CURRENT_USER\Software\RestoConcept\Database", "user_host", Nothing).ToString
            End If
        End Get
        Set(ByVal value As String)
            My.Computer.Registry.SetValue("HKEY_CURRENT_USER\Software\RestoConcept\Database", "user_host", value)
        End Set
    End Property

    Friend Property SQLDataSource() As String
        Get
            If My.Computer.Registry.GetValue("HKEY_CURRENT_USER\Software\RestoConcept\Database", "DataSource", Nothing) Is Nothing Then
                My.Computer.Registry.SetValue("HKEY_CURRENT_USER\Software\RestoConcept\Database", "DataSource", "")
                Return ""
            Else
                Return My.Computer.Registry.GetValue("HKEY_CURRENT_USER\Software\RestoConcept\Database", "DataSource", Nothing).ToString
            End If
        End Get
        Set(ByVal value As String)
            My.Computer.Registry.SetValue("HKEY_CURRENT_USER\Software\RestoConcept\Database", "DataSource", value)
        End Set
    End Property

    ''' <summary>
    ''' Database name for the DownloadPIC connection string. It defaults to "" when the registry
    ''' value is missing.
    ''' </summary>
    Friend Property SQLInitialCatalog() As String
        Get
            If My.Computer.Registry.GetValue("HKEY_CURRENT_USER\Software\RestoConcept\Database", "InitialCatalog", Nothing) Is Nothing Then
                My.Computer.Registry.SetValue("HKEY_CURRENT_USER\Software\RestoConcept\Database", "InitialCatalog", "")
                Return ""
            Else
                Return My.Computer.Registry.GetValue("HKEY_CURRENT_USER\Software\RestoConcept\Database", "InitialCatalog", Nothing).ToString
            End If
        End Get
        Set(ByVal value As String)
            My.Computer.Registry.SetValue("HKEY_CURRENT_USER\Software\RestoConcept\Database", "InitialCatalog", value)
        End Set
    End Property

    ''' <summary>
    ''' Stored under a different registry key from the other settings. Any value other than "0"
    ''' makes Lecture query the restoconcept_be table instead of the table chosen by MyName.
    ''' </summary>
    Friend Property fdm() As String
        Get
            If My.Computer.Registry.GetValue("HKEY_CURRENT_USER\Software\Microsoft", "fdm", Nothing) Is Nothing Then
                My.Computer.Registry.SetValue("HKEY_CURRENT_USER\Software\Microsoft", "fdm", "0")
                Return "0"
            Else
                Return My.Computer.Registry.GetValue("HKEY_CURRENT_USER\Software\Microsoft", "fdm", Nothing).ToString
            End If
        End Get
        Set(ByVal value As String)
            My.Computer.Registry.SetValue("HKEY_CURRENT_USER\Software\Microsoft", "fdm", value)
        End Set
    End Property

    ''' <summary>
    ''' Evaluated once when the form instance is built. The registry value wins when present;
    ''' otherwise the built-in connection string is used. Lecture's cloud query connects through
    ''' this string, while DownloadPIC builds its own from the host settings.
    ''' </summary>
    Dim ConnexionSql = If(My.Computer.Registry.GetValue("HKEY_CURRENT_USER\Software\RestoConcept\Database", "ConnexionSql", Nothing), "Database =update;Data Source = update.example; User Id=reader; Password=<password>;Connection Timeout=40")
    Private Sub download_picture_Load(sender As Object, e As EventArgs) Handles MyBase.Load

        ' Reading and writing MyName forces the getter to run, so a missing registry value is
        ' created at load time.
        MyName = MyName
        Try
            ' The directory is the copy target used in FormClosing for the same TABLETTE "0" case.
            ' Failures such as missing rights are swallowed, and the later copies then fail inside
            ' their own Try.
            If TABLETTE = "0" Then My.Computer.FileSystem.CreateDirectory("C:\wamp\www\pic\")
        Catch
        End Try

        ' Raises the per-host concurrent connection limit. Every file is fetched from one or two
        ' hosts, so the parallel downloads started by Lecture would otherwise queue behind the
        ' default limit.
        Net.ServicePointManager.DefaultConnectionLimit = 40
        ' Lecture runs from the first timer tick instead of from Load, so the form is already
        ' shown when the list fills and any error message box appears.
        Timer1.Enabled = True
    End Sub


    Private Sub Button1_Click(sender As Object, e As EventArgs)
        Lecture(False)

    End Sub
    ''' <summary>
    ''' Mode flag with a default of "0". Lecture converts it with CDbl, so a non-numeric stored
    ''' value throws there and is reported by Lecture's message box.
    ''' </summary>
    Friend Property TABLETTE() As String
        Get
            If My.Computer.Registry.GetValue("HKEY_CURRENT_USER\Software\RestoConcept\Database", "tablette", Nothing) Is Nothing Then
                My.Computer.Registry.SetValue("HKEY_CURRENT_USER\Software\RestoConcept\Database", "tablette", "0")
                Return "0"
            Else
                Return My.Computer.Registry.GetValue("HKEY_CURRENT_USER\Software\RestoConcept\Database", "tablette", Nothing).ToString
            End If
        End Get
        Set(ByVal value As String)
            My.Computer.Registry.SetValue("HKEY_CURRENT_USER\Software\RestoConcept\Database", "tablette", value)
        End Set
    End Property

    ''' <summary>
    ''' Fills ListBox1 with URLs and queues one download per file in ListViewExtended1. Etat False
    ''' resumes partial files through ResumeDownload, and Etat True restarts them through
    ''' StartDownload. TABLETTE 0 reads the file list from a cloud MySQL table; any other value
    ''' fetches a fixed list from SQLDataSource. Running as updatepic.exe hands everything to
    ''' DownloadPIC. Any exception ends the pass with a critical message box.
    ''' </summary>
    Sub Lecture(ByVal Etat As Boolean)
        Try


            Dim requete As String = ""
            ' "0", "0.0" and "00" all count as zero here, while FormClosing and Load compare the
            ' string to "0" exactly.
            If CDbl(TABLETTE) = 0 Then

                If fdm = "0" Then


                    ' The table name depends on MyName, with the last branch used when fdm is not
                    ' "0". Inside each branch, the executable's file name picks the row filter.
                    If MyName <> "RetailConcept" Then
                        ' When DomainProxy holds this fixed text, the query has no etat or type
                        ' filter and every row of the table is fetched. The executable-name switch
                        ' is also skipped in this case, including the updatepic.exe hand-off.
                        If DomainProxy.Text = "11111111111" Then
                            requete = "SELECT * FROM restoconcept "

                        Else
                            ' The file name is compared in lower case, so renaming the executable
                            ' changes which rows are fetched. updatepic.exe fetches none from
                            ' here; update.exe fetches only rows of type 'update'; any other name
                            ' fetches every row with a non-zero etat.
                            Select Case System.IO.Path.GetFileName(Application.ExecutablePath).ToLower
                                Case "updatepic.exe"
                                    DownloadPIC(Etat)
                                    Return
                                Case "update.exe"
                                    Me.Text = "UPDATE RESTOCONCEPT FROM CLOUD"
                                    requete = "SELECT * FROM restoconcept where etat <> 0 and type = 'update'"
                                Case Else
                                    requete = "SELECT * FROM restoconcept where etat <> 0"
                                    Me.Text = "SETUP RESTOCONCEPT FROM CLOUD"

                            End Select
                        End If

                    Else

                        If DomainProxy.Text = "11111111111" Then
                            requete = "SELECT * FROM retailconcept "

                        Else
                            Select Case System.IO.Path.GetFileName(Application.ExecutablePath).ToLower
                                Case "updatepic.exe"
                                    DownloadPIC(Etat)
                                    Return
                                Case "update.exe"
                                    Me.Text = "UPDATE RETAILCONCEPT FROM CLOUD"
                                    requete = "SELECT * FROM retailconcept where etat <> 0 and type = 'update'"
                                Case Else
                                    requete = "SELECT * FROM retailconcept where etat <> 0"
                                    Me.Text = "SETUP RETAILCONCEPT FROM CLOUD"
                            End Select
                        End If

                    End If

                Else
                    If DomainProxy.Text = "11111111111" Then
                        requete = "SELECT * FROM restoconcept_be "

                    Else
                        Select Case System.IO.Path.GetFileName(Application.ExecutablePath).ToLower
                            Case "updatepic.exe"
                                DownloadPIC(Etat)
                                Return
                            Case "update.exe"
                                Me.Text = "UPDATE FDM RESTOCONCEPT FROM CLOUD"
                                requete = "SELECT * FROM restoconcept_be where etat <> 0 and type = 'update'"
                            Case Else
                                requete = "SELECT * FROM restoconcept_be where etat <> 0"
                                Me.Text = "SETUP FDM RESTOCONCEPT FROM CLOUD"

                        End Select
                    End If
                End If

                ' Using disposes the connection even when a read throws, before the Catch below
                ' shows the error.
                Using Connexion As New MySqlConnection(ConnexionSql)
                    Dim cmd As New MySqlCommand(requete, Connexion)
                    Dim Chemin As String = Application.StartupPath & "\"
                    Connexion.Open()
                    ListBox1.Items.Clear()
                    Dim reader As MySqlDataReader = cmd.ExecuteReader
                    While reader.Read

                        ' Column 2 of each row is the source URL and column 0 is the destination
                        ' file name. The table's column order therefore has to stay fixed for
                        ' SELECT * to work.
                        Dim MyUrl As String = reader.GetString(2)
                        ListBox1.Items.Add(MyUrl)
                        ' Etat decides between continuing a partial file and starting over. The
                        ' same rule applies to every download this form queues.
                        If Not Etat Then
                            ' Column 0 is combined with the startup folder, so a name containing a
                            ' subfolder lands in that subfolder below the executable.
                            ListViewExtended1.ResumeDownload(MyUrl, IO.Path.Combine(Chemin, reader.GetString(0)))

                        Else
                            ListViewExtended1.StartDownload(MyUrl, IO.Path.Combine(Chemin, reader.GetString(0)))


                        End If
                    End While
                    ' The reader is closed after the command is disposed, and the connection is
                    ' closed again by End Using. These explicit calls only bring the release
                    ' forward.
                    cmd.Dispose()
                    reader.Close()
                    Connexion.Close()
                End Using
            Else
                ' Name first holds the executable name for this check, then is reused as the
                ' destination file name for each fixed download below.
                Dim Name = System.IO.Path.GetFileName(Application.ExecutablePath).ToLower

                Dim Chemin As String = ""
                Dim MyUrl As String = ""

                If Name = "updatepic.exe" Then
                    DownloadPIC(Etat)
                    Return
                Else
                    ' Each block that follows repeats the same four steps: destination folder,
                    ' file name, URL under /pic/ on SQLDataSource, and list entry. It then starts
                    ' or resumes the download. Adding a file means adding one more block in the
                    ' same shape.
                    Me.Text = "UPDATE FROM RESTOCONCEPT MASTER "

                    ListBox1.Items.Clear()

                    Chemin = Application.StartupPath & "\"
                    Name = "BE.ini"
                    MyUrl = "http://" & SQLDataSource & "/pic/BE.ini"
                    ListBox1.Items.Add(MyUrl)
                    If Not Etat Then
                        ListViewExtended1.ResumeDownload(MyUrl, IO.Path.Combine(Chemin, Name))

                    Else
                        ListViewExtended1.StartDownload(MyUrl, IO.Path.Combine(Chemin, Name))


                    End If
                    Chemin = Application.StartupPath & "\"
                    Name = "DE.ini"
                    MyUrl = "http://" & SQLDataSource & "/pic/DE.ini"
                    ListBox1.Items.Add(MyUrl)
                    If Not Etat Then
                        ListViewExtended1.ResumeDownload(MyUrl, IO.Path.Combine(Chemin, Name))

                    Else
                        ListViewExtended1.StartDownload(MyUrl, IO.Path.Combine(Chemin, Name))


                    End If

                    Chemin = Application.StartupPath & "\"
                    Name = "EN.ini"
                    MyUrl = "http://" & SQLDataSource & "/pic/EN.ini"
                    ListBox1.Items.Add(MyUrl)
                    If Not Etat Then
                        ListViewExtended1.ResumeDownload(MyUrl, IO.Path.Combine(Chemin, Name))

                    Else
                        ListViewExtended1.StartDownload(MyUrl, IO.Path.Combine(Chemin, Name))


                    End If

                    Chemin = Application.StartupPath & "\"
                    Name = "ES.ini"
                    MyUrl = "http://" & SQLDataSource & "/pic/ES.ini"
                    ListBox1.Items.Add(MyUrl)
                    If Not Etat Then
                        ListViewExtended1.ResumeDownload(MyUrl, IO.Path.Combine(Chemin, Name))

                    Else
                        ListViewExtended1.StartDownload(MyUrl, IO.Path.Combine(Chemin, Name))


                    End If

                    Chemin = Application.StartupPath & "\"
                    Name = "FR.ini"
                    MyUrl = "http://" & SQLDataSource & "/pic/FR.ini"
                    ListBox1.Items.Add(MyUrl)
                    If Not Etat Then
                        ListViewExtended1.ResumeDownload(MyUrl, IO.Path.Combine(Chemin, Name))

                    Else
                        ListViewExtended1.StartDownload(MyUrl, IO.Path.Combine(Chemin, Name))


                    End If

                    Chemin = Application.StartupPath & "\"
                    Name = "IT.ini"
                    MyUrl = "http://" & SQLDataSource & "/pic/IT.ini"
                    ListBox1.Items.Add(MyUrl)
                    If Not Etat Then
                        ListViewExtended1.ResumeDownload(MyUrl, IO.Path.Combine(Chemin, Name))

                    Else
                        ListViewExtended1.StartDownload(MyUrl, IO.Path.Combine(Chemin, Name))


                    End If

                    Chemin = Application.StartupPath & "\"
                    Name = "MY.ini"
                    MyUrl = "http://" & SQLDataSource & "/pic/MY.ini"
                    ListBox1.Items.Add(MyUrl)
                    If Not Etat Then
                        ListViewExtended1.ResumeDownload(MyUrl, IO.Path.Combine(Chemin, Name))

                    Else
                        ListViewExtended1.StartDownload(MyUrl, IO.Path.Combine(Chemin, Name))


                    End If

                    Chemin = Application.StartupPath & "\"
                    Name = "ND.ini"
                    MyUrl = "http://" & SQLDataSource & "/pic/ND.ini"
                    ListBox1.Items.Add(MyUrl)
                    If Not Etat Then
                        ListViewExtended1.ResumeDownload(MyUrl, IO.Path.Combine(Chemin, Name))

                    Else
                        ListViewExtended1.StartDownload(MyUrl, IO.Path.Combine(Chemin, Name))


                    End If

                    Chemin = Application.StartupPath & "\"
                    Name = "OR.ini"
                    MyUrl = "http://" & SQLDataSource & "/pic/OR.ini"
                    ListBox1.Items.Add(MyUrl)
                    If Not Etat Then
                        ListViewExtended1.ResumeDownload(MyUrl, IO.Path.Combine(Chemin, Name))

                    Else
                        ListViewExtended1.StartDownload(MyUrl, IO.Path.Combine(Chemin, Name))


                    End If

                    Chemin = Application.StartupPath & "\"
                    Name = "TU.ini"
                    MyUrl = "http://" & SQLDataSource & "/pic/TU.ini"
                    ListBox1.Items.Add(MyUrl)
                    If Not Etat Then
                        ListViewExtended1.ResumeDownload(MyUrl, IO.Path.Combine(Chemin, Name))

                    Else
                        ListViewExtended1.StartDownload(MyUrl, IO.Path.Combine(Chemin, Name))


                    End If

                    Chemin = Application.StartupPath & "\"
                    Name = "ListModePaid.ini"
                    MyUrl = "http://" & SQLDataSource & "/pic/ListModePaid.ini"
                    ListBox1.Items.Add(MyUrl)
                    If Not Etat Then
                        ListViewExtended1.ResumeDownload(MyUrl, IO.Path.Combine(Chemin, Name))

                    Else
                        ListViewExtended1.StartDownload(MyUrl, IO.Path.Combine(Chemin, Name))


                    End If

                    ' The executables are downloaded over the running program's folder. Replacing
                    ' a file in use depends on how ListViewExtended1 writes it.
                    Chemin = Application.StartupPath & "\"
                    Name = "RestoConcept_Tablette.exe"
                    MyUrl = "http://" & SQLDataSource & "/pic/RestoConcept_Tablette.exe"
                    ListBox1.Items.Add(MyUrl)
                    If Not Etat Then
                        ListViewExtended1.ResumeDownload(MyUrl, IO.Path.Combine(Chemin, Name))

                    Else
                        ListViewExtended1.StartDownload(MyUrl, IO.Path.Combine(Chemin, Name))


                    End If


                    Chemin = Application.StartupPath & "\"
                    Name = "RestoConcept.exe"
                    MyUrl = "http://" & SQLDataSource & "/pic/RestoConcept.exe"
                    ListBox1.Items.Add(MyUrl)
                    If Not Etat Then
                        ListViewExtended1.ResumeDownload(MyUrl, IO.Path.Combine(Chemin, Name))

                    Else
                        ListViewExtended1.StartDownload(MyUrl, IO.Path.Combine(Chemin, Name))


                    End If

                    Chemin = Application.StartupPath & "\"
                    Name = "tpe.exe"
                    MyUrl = "http://" & SQLDataSource & "/pic/tpe.exe"
                    ListBox1.Items.Add(MyUrl)
                    If Not Etat Then
                        ListViewExtended1.ResumeDownload(MyUrl, IO.Path.Combine(Chemin, Name))

                    Else
                        ListViewExtended1.StartDownload(MyUrl, IO.Path.Combine(Chemin, Name))


                    End If

                    ' This file is the same updatepic.exe that routes Lecture into DownloadPIC, so
                    ' this pass also refreshes that executable.
                    Chemin = Application.StartupPath & "\"
                    Name = "updatepic.exe"
                    MyUrl = "http://" & SQLDataSource & "/pic/updatepic.exe"
                    ListBox1.Items.Add(MyUrl)
                    If Not Etat Then
                        ListViewExtended1.ResumeDownload(MyUrl, IO.Path.Combine(Chemin, Name))

                    Else
                        ListViewExtended1.StartDownload(MyUrl, IO.Path.Combine(Chemin, Name))


                    End If
                End If
            End If
        Catch ex As Exception
            ' A single message box covers conversion, connection, query and download-start errors.
            ' Downloads queued before the failure keep running.
            MsgBox(ex.Message, MsgBoxStyle.Critical)
        End Try
    End Sub
    ''' <summary>
    ''' Runs only when the program runs as updatepic.exe. Pass one collects picture names from the
    ''' treeview table into StartupPath\TreeView. Pass two collects message files from the stock
    ''' table into StartupPath\MSG. Both passes filter by myidshop and connect with the stored host,
    ''' catalog, user and decoded psw_host. ListBox1 is used as a per-pass set of URLs already
    ''' queued.
    ''' </summary>
    Private Sub DownloadPIC(ByVal Etat As Boolean)
        Try

            Dim updatelocation As String = IO.Path.GetFileName(Application.ExecutablePath).ToLower
            Dim Name As String = ""
            Dim MyUrl As String = ""

            If updatelocation = "updatepic.exe" Then
                Me.Text = "UPDATE PICTURE FROM RESTOCONCEPT MASTER "


                ' @idshop is bound as a parameter, so the shop id from the registry is never
                ' pasted into the SQL text.
                Dim requete = "SELECT `nom` FROM treeview where idshop = @idshop"
                ' An empty SQLInitialCatalog, SQLDataSource or user_host still builds a string,
                ' and Open then throws into the Catch below.
                Dim ConnexionSql = "Database=" & SQLInitialCatalog & ";Data Source=" & SQLDataSource & ";User Id=" & user_host & "; Password=" & psw_host & ";Connection Timeout=20"
                Dim Connexion As New MySqlConnection(ConnexionSql)
                Dim cmd As New MySqlCommand(requete, Connexion)
                cmd.Parameters.AddWithValue("@idshop", myidshop)
                Connexion.Open()
                Dim reader As MySqlDataReader = cmd.ExecuteReader
                ListBox1.Items.Clear()

                While reader.Read
                    updatelocation = Application.StartupPath & "\TreeView\"
                    ' Only the text before the first "|" is used. That text is then split on
                    ' backslashes into path segments.
                    Dim apath() As String = Split(reader.GetString(0), "|")
                    apath = Split(apath(0), "\")
                    ' With three or more segments, the loop ends on y = 1, so the second segment
                    ' wins. Example: "a\b\c|x" gives "b.jpeg". With one or two segments, the last
                    ' one is taken: "a\b" gives "b.jpeg" and "a" gives "a.jpeg".
                    If apath.Length > 2 Then
                        For y = apath.Length - 1 To 1 Step -1
                            Name = apath(y) & ".jpeg"
                        Next
                    Else

                        Name = apath(apath.Length - 1) & ".jpeg"
                    End If

                    MyUrl = "http://" & SQLDataSource & "/pic/" & Name

                    ' The same picture can appear in many rows. The URL check queues each file
                    ' once per pass.
                    If Not ListBox1.Items.Contains(MyUrl) Then
                        ListBox1.Items.Add(MyUrl)
                        If Not Etat Then
                            ListViewExtended1.ResumeDownload(MyUrl, IO.Path.Combine(updatelocation, Name))
                        Else
                            ListViewExtended1.StartDownload(MyUrl, IO.Path.Combine(updatelocation, Name))
                        End If

                    End If
                    ' apath(0) is the first backslash segment. When it holds a colon, the text
                    ' after the first colon names a second picture. Example: "x:y\z" queues
                    ' "z.jpeg" from the code above and "y.jpeg" here.
                    apath = Split(apath(0), ":")


                    ' Text after a second colon is ignored, because only apath(1) is used.
                    If apath.Length > 1 Then
                        Name = apath(1) & ".jpeg"
                        MyUrl = "http://" & SQLDataSource & "/pic/" & Name
                        If Not ListBox1.Items.Contains(MyUrl) Then
                            ListBox1.Items.Add(MyUrl)
                            If Not Etat Then
                                ListViewExtended1.ResumeDownload(MyUrl, IO.Path.Combine(updatelocation, Name))

                            Else
                                ListViewExtended1.StartDownload(MyUrl, IO.Path.Combine(updatelocation, Name))
                            End If

                        End If
                    End If

                End While
                ' The first connection is closed before the second query reuses the Connexion, cmd
                ' and reader variables.
                reader.Close()
                Connexion.Close()
                cmd.Dispose()

                ' Clearing the list resets the duplicate check. A URL queued in pass one can be
                ' queued again in pass two, which uses a different target folder.
                ListBox1.Items.Clear()

                Me.Text = "UPDATE PICTURE FROM RESTOCONCEPT MASTER "

                ' DISTINCT already removes repeated names. The ListBox check below catches names
                ' that differ only in ways MySQL treats as equal.
                requete = "SELECT distinct `MSGlist` FROM `stock` WHERE idshop = @idshop"
                ConnexionSql = "Database=" & SQLInitialCatalog & ";Data Source=" & SQLDataSource & ";User Id=" & user_host & "; Password=" & psw_host & ";Connection Timeout=20"

                Connexion = New MySqlConnection(ConnexionSql)
                cmd = New MySqlCommand(requete, Connexion)
                cmd.Parameters.AddWithValue("@idshop", myidshop)
                Connexion.Open()
                reader = cmd.ExecuteReader
                ListBox1.Items.Clear()

                While reader.Read
                    ' MSGlist values are used as the full file name with no extension added, both
                    ' in the URL and under StartupPath\MSG.
                    updatelocation = Application.StartupPath & "\MSG\"
                    Name = reader.GetString(0)
                    ' Rows with an empty MSGlist are skipped, so no URL ending in "/pic/" is
                    ' queued.
                    If Name <> "" Then
                        MyUrl = "http://" & SQLDataSource & "/pic/" & Name
                        If Not ListBox1.Items.Contains(MyUrl) Then
                            ListBox1.Items.Add(MyUrl)
                            If Not Etat Then
                                ListViewExtended1.ResumeDownload(MyUrl, IO.Path.Combine(updatelocation, Name))
                            Else
                                ListViewExtended1.StartDownload(MyUrl, IO.Path.Combine(updatelocation, Name))

                            End If
                        End If
                    End If
                End While
                reader.Close()
                Connexion.Close()
                cmd.Dispose()

                ' The list is left empty at the end. Only ListViewExtended1 shows what was queued.
                ListBox1.Items.Clear()

            End If
        Catch ex As Exception
            MsgBox(ex.Message, MsgBoxStyle.Critical)
        End Try
    End Sub

    Friend Property myidshop() As String
        Get
            If My.Computer.Registry.GetValue("HKEY_CURRENT_USER\Software\RestoConcept\Database", "myshop", Nothing) Is Nothing Then
                My.Computer.Registry.SetValue("HKEY_CURRENT_USER\Software\RestoConcept\Database", "myshop", "")

                Return ""
            Else
                Return My.Computer.Registry.GetValue("HKEY_CURRENT_USER\Software\RestoConcept\Database", "myshop", Nothing).ToString
            End If
        End Get
        Set(ByVal value As String)
            My.Computer.Registry.SetValue("HKEY_CURRENT_USER\Software\RestoConcept\Database", "myshop", value)
        End Set
    End Property


    Private Sub Button3_Click(sender As Object, e As EventArgs)

        For t = 0 To ListBox1.Items.Count - 1
            If Not ListBox1.Items(t).Tag Is Nothing Then
                Dim FileDownloader As DownloadFileAsyncExtended = ListBox1.Items(t).Tag
                If Not FileDownloader.IsBusy Then FileDownloader.ResumeAsync()
            End If
        Next

    End Sub


    ''' <summary>
    ''' Items are removed from the last index down, so each removal leaves the lower indices valid.
    ''' Their Tag downloaders are not cancelled here.
    ''' </summary>
    Private Sub btnStartDownload_Click(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles btnStartDownload.Click
        For t As Integer = ListViewExtended1.Items.Count - 1 To 0 Step -1

            ListViewExtended1.Items(t).Remove()


        Next
        ' Etat True makes every queued file start from the beginning instead of resuming.
        Lecture(True)

    End Sub

    ''' <summary>
    ''' Each item's Tag holds its DownloadFileAsyncExtended. Only downloads that are not busy are
    ''' resumed, so running ones are not restarted.
    ''' </summary>
    Private Sub btnResumeAll_Click(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles btnResumeAll.Click
        For t = 0 To ListViewExtended1.Items.Count - 1
            If Not ListViewExtended1.Items(t).Tag Is Nothing Then
                Dim FileDownloader As DownloadFileAsyncExtended = ListViewExtended1.Items(t).Tag
                If Not FileDownloader.IsBusy Then FileDownloader.ResumeAsync()
            End If
        Next
    End Sub

    ''' <summary>
    ''' Cancelling pauses the download. btnResumeAll can later continue it with ResumeAsync.
    ''' </summary>
    Private Sub btnPause_Click(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles btnPause.Click
        For t = 0 To ListViewExtended1.SelectedItems.Count - 1
            If Not ListViewExtended1.SelectedItems(t).Tag Is Nothing Then
                Dim FileDownloader As DownloadFileAsyncExtended = ListViewExtended1.SelectedItems(t).Tag
                FileDownloader.CancelAsync()
            End If
        Next
    End Sub

    Private Sub btnPauseAll_Click(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles btnPauseAll.Click
        For t = 0 To ListViewExtended1.Items.Count - 1
            If Not ListViewExtended1.Items(t).Tag Is Nothing Then
                Dim FileDownloader As DownloadFileAsyncExtended = ListViewExtended1.Items(t).Tag
                FileDownloader.CancelAsync()
            End If
        Next
    End Sub

    Private Sub btnRemove_Click(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles btnRemove.Click
        ' The loop counts down because removing an item also removes it from SelectedItems, which
        ' shifts the later indices.
        For t As Integer = ListViewExtended1.SelectedItems.Count - 1 To 0 Step -1

            If Not ListViewExtended1.SelectedItems(t).Tag Is Nothing Then
                Dim FileDownloader As DownloadFileAsyncExtended = ListViewExtended1.SelectedItems(t).Tag
                FileDownloader.CancelAsync()
                ' The Tag is cleared before the item is removed, so nothing in the list still
                ' points at the cancelled downloader.
                ListViewExtended1.SelectedItems(t).Tag = Nothing
                ListViewExtended1.SelectedItems(t).Remove()
            Else
                ListViewExtended1.SelectedItems(t).Remove()
            End If

        Next
    End Sub

    ''' <summary>
    ''' Same cancel-and-remove steps as btnRemove, applied to every item from the last one down.
    ''' </summary>
    Private Sub btnRemoveAll_Click(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles btnRemoveAll.Click
        For t As Integer = ListViewExtended1.Items.Count - 1 To 0 Step -1

            If Not ListViewExtended1.Items(t).Tag Is Nothing Then
                Dim FileDownloader As DownloadFileAsyncExtended = ListViewExtended1.Items(t).Tag
                FileDownloader.CancelAsync()
                ListViewExtended1.Items(t).Tag = Nothing
                ListViewExtended1.Items(t).Remove()
            Else
                ListViewExtended1.Items(t).Remove()
            End If

        Next
    End Sub

    ''' <summary>
    ''' Cancels every download first, then in TABLETTE "0" mode copies the downloaded .ini files and
    ''' two executables into the web directory created in Load, overwriting existing copies.
    ''' </summary>
    Private Sub download_picture_FormClosing(sender As Object, e As FormClosingEventArgs) Handles MyBase.FormClosing
        For t = 0 To ListViewExtended1.Items.Count - 1
            If Not ListViewExtended1.Items(t).Tag Is Nothing Then

                Dim FileDownloader As DownloadFileAsyncExtended = ListViewExtended1.Items(t).Tag
                FileDownloader.CancelAsync()
            End If
        Next
        Try


            ' The copies run in a fixed order inside one Try. The first missing or locked file
            ' stops every copy after it, with no message.
            If TABLETTE = "0" Then
                Dim cible As String = ""


                cible = Application.StartupPath & "\BE.ini"
                ' The doubled backslash yields a path such as C:\wamp\www\pic\\BE.ini, which
                ' Windows path handling treats as a single separator.
                System.IO.File.Copy(cible, "C:\wamp\www\pic\\" & "BE.ini", True)
                cible = Application.StartupPath & "\DE.ini"
                System.IO.File.Copy(cible, "C:\wamp\www\pic\\" & "DE.ini", True)
                cible = Application.StartupPath & "\EN.ini"
                System.IO.File.Copy(cible, "C:\wamp\www\pic\\" & "EN.ini", True)
                cible = Application.StartupPath & "\ES.ini"
                System.IO.File.Copy(cible, "C:\wamp\www\pic\\" & "ES.ini", True)
                cible = Application.StartupPath & "\FR.ini"
                System.IO.File.Copy(cible, "C:\wamp\www\pic\\" & "FR.ini", True)

                cible = Application.StartupPath & "\IT.ini"
                System.IO.File.Copy(cible, "C:\wamp\www\pic\\" & "IT.ini", True)
                cible = Application.StartupPath & "\MY.ini"
                System.IO.File.Copy(cible, "C:\wamp\www\pic\\" & "MY.ini", True)
                cible = Application.StartupPath & "\ND.ini"
                System.IO.File.Copy(cible, "C:\wamp\www\pic\\" & "ND.ini", True)
                cible = Application.StartupPath & "\OR.ini"
                System.IO.File.Copy(cible, "C:\wamp\www\pic\\" & "OR.ini", True)
                cible = Application.StartupPath & "\TU.ini"
                System.IO.File.Copy(cible, "C:\wamp\www\pic\\" & "TU.ini", True)


                cible = Application.StartupPath & "\RestoConcept_Tablette.exe"
                System.IO.File.Copy(cible, "C:\wamp\www\pic\\" & "RestoConcept_Tablette.exe", True)
                cible = Application.StartupPath & "\RestoConcept.exe"
                System.IO.File.Copy(cible, "C:\wamp\www\pic\\" & "RestoConcept.exe", True)
            End If
        Catch
        End Try

    End Sub

    Private Sub download_picture_FormClosed(sender As Object, e As FormClosedEventArgs) Handles MyBase.FormClosed
        Try


        Catch : End Try
    End Sub

    Private Sub ListViewExtended1_DoubleClick(sender As Object, e As EventArgs) Handles ListViewExtended1.DoubleClick


        Dim MyPath As String = Application.StartupPath & "\"
        ' SelectedItems(0) assumes the double-click left a selection. The list item text supplies
        ' the destination name under the startup folder.
        Dim Ligne As Object = ListViewExtended1.SelectedItems(0)
        'de download vers path
        MyPath += Ligne.text

        ' Tag is read late-bound through Object to get the downloader's Url. The same URL is then
        ' restarted from the beginning into MyPath.
        Dim MyUrl = Ligne.Tag.Url
        ListViewExtended1.StartDownload(MyUrl, MyPath)

    End Sub

    Private Sub ListViewExtended1_SelectedIndexChanged(sender As Object, e As EventArgs) Handles ListViewExtended1.SelectedIndexChanged
        ' Remove is enabled only while at least one item is selected.
        btnRemove.Enabled = ListViewExtended1.SelectedItems.Count > 0
    End Sub

    Private Sub Timer1_Tick(sender As Object, e As EventArgs) Handles Timer1.Tick
        ' The timer is disabled before Lecture runs, so the automatic resume pass happens once per
        ' form load.
        Timer1.Enabled = False
        Lecture(False)

    End Sub

    Private Sub ToolStripButton1_Click(sender As Object, e As EventArgs) Handles ToolStripButton1.Click
        ' Restarting reruns Load and the timer with the new value, so the list is rebuilt from the
        ' other table.
        MyName = "RestoConcept"
        Application.Restart()
    End Sub

    Private Sub ToolStripButton2_Click(sender As Object, e As EventArgs) Handles ToolStripButton2.Click

        ' Same switch as ToolStripButton1 in the other direction. Application.Restart relaunches
        ' the same executable name, so the branch chosen from the executable name in Lecture is
        ' kept.
        MyName = "RetailConcept"
        Application.Restart()
    End Sub
End Class
