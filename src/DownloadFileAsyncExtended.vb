Imports System.ComponentModel
Imports System.Net

''' <summary>Downloads one URL into one file; progress and the end reach the caller's thread.</summary>
Public Class DownloadFileAsyncExtended
    Inherits BackgroundWorker

    ''' <summary>
    ''' Set once by the constructor; OnDoWork builds the request from it.
    ''' </summary>
    Public ReadOnly Url As String
    Private ReadOnly Chemin As String

    ''' <summary>
    ''' Progress and cancellation must be switched on here, because OnDoWork calls ReportProgress
    ''' and the list calls CancelAsync.
    ''' </summary>
    Public Sub New(ByVal MyUrl As String, ByVal MyPath As String)
        Url = MyUrl
        Chemin = MyPath
        WorkerReportsProgress = True
        WorkerSupportsCancellation = True
    End Sub

    ''' <summary>Goes on from the bytes already in the file (HTTP Range).</summary>
    Public Sub ResumeAsync()
        RunWorkerAsync(True)
    End Sub

    Protected Overrides Sub OnDoWork(ByVal e As DoWorkEventArgs)
        IO.Directory.CreateDirectory(IO.Path.GetDirectoryName(Chemin))
        Dim Recu As Long = 0
        ' A plain RunWorkerAsync() passes Nothing, and CBool(Nothing) is False, so the file starts
        ' from zero. Resuming with 1000 bytes on disk sets Recu to 1000.
        If CBool(e.Argument) AndAlso IO.File.Exists(Chemin) Then Recu = New IO.FileInfo(Chemin).Length

        Dim Requete As HttpWebRequest = WebRequest.Create(Url)
        ' With Recu 1000 this asks for "bytes=1000-". Any other error status is not caught, so it
        ' reaches RunWorkerCompleted as e.Error.
        If Recu > 0 Then Requete.AddRange(Recu)
        Dim Reponse As HttpWebResponse
        Try
            Reponse = Requete.GetResponse()
        Catch ex As WebException When ex.Response IsNot Nothing AndAlso CType(ex.Response, HttpWebResponse).StatusCode = HttpStatusCode.RequestedRangeNotSatisfiable
            ' the file is already whole
            e.Result = Recu & " / " & Recu
            Return
        End Try

        Using Reponse
            ' 200 to a Range request: the server starts over, so does the file
            If Reponse.StatusCode <> HttpStatusCode.PartialContent Then Recu = 0
            ' A 206 response with ContentLength 500 after 1000 bytes gives Total 1500. An unknown
            ' length (-1) keeps Total at -1.
            Dim Total As Long = If(Reponse.ContentLength < 0, -1, Recu + Reponse.ContentLength)
            ' Append keeps the bytes already on disk, while Create empties the file for a fresh
            ' start or a 200 answer.
            Using Flux = Reponse.GetResponseStream(), Fichier As New IO.FileStream(Chemin, If(Recu > 0, IO.FileMode.Append, IO.FileMode.Create))
                Dim Tampon(65535) As Byte
                Dim Lu As Integer = Flux.Read(Tampon, 0, Tampon.Length)
                Dim Dernier As Integer = 0
                While Lu > 0
                    Fichier.Write(Tampon, 0, Lu)
                    Recu += Lu
                    ' The chunk is written before the check, so a pause keeps every byte read so
                    ' far.
                    If CancellationPending Then
                        e.Cancel = True
                        Return
                    End If
                    If Environment.TickCount - Dernier > 200 Then
                        Dernier = Environment.TickCount
                        ' With Recu 750 and Total 1500 the percentage is 750*100\1500 = 50. An
                        ' unknown total shows 0 % with the text "750 / -1".
                        ReportProgress(If(Total > 0, CInt(Recu * 100 \ Total), 0), Recu & " / " & Total)
                    End If
                    Lu = Flux.Read(Tampon, 0, Tampon.Length)
                End While
            End Using
            e.Result = Recu & " / " & Recu
        End Using
    End Sub
End Class
