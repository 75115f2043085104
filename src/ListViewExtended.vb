''' <summary>The download list: a row per file, with its progress drawn as a bar and its state.</summary>
Public Class ListViewExtended
    Inherits ListView

    ''' <summary>
    ''' OnDrawSubItem draws column 1 as a bar, and column 2 holds the worker's state text.
    ''' </summary>
    Public Sub New()
        Columns.Add("File", 300)
        Columns.Add("Progress", 200)
        Columns.Add("State", 400)
    End Sub

    Public Sub StartDownload(ByVal MyUrl As String, ByVal MyPath As String)
        Download(MyUrl, MyPath, False)
    End Sub

    Public Sub ResumeDownload(ByVal MyUrl As String, ByVal MyPath As String)
        Download(MyUrl, MyPath, True)
    End Sub

    Private Sub Download(ByVal MyUrl As String, ByVal MyPath As String, ByVal Reprise As Boolean)
        ' the row's text is the path relative to the program's folder
        Dim Nom As String = MyPath
        ' With StartupPath "C:\app", the path "C:\app/pic/a.jpg" becomes "pic\a.jpg" after the
        ' replacements and the trim.
        If Nom.StartsWith(Application.StartupPath) Then Nom = Nom.Substring(Application.StartupPath.Length)
        Nom = Nom.Replace("/", "\").Replace("\\", "\").TrimStart("\"c)

        ' Nom is both the key and the text of the row, so downloading the same path again reuses
        ' its row.
        Dim Ligne As ListViewItem = Items(Nom)
        If Ligne Is Nothing Then
            Ligne = Items.Add(Nom, Nom, -1)
            Ligne.SubItems.Add("0 %")
            Ligne.SubItems.Add("")
        End If
        Ligne.ToolTipText = MyUrl

        Dim FileDownloader As New DownloadFileAsyncExtended(MyUrl, MyPath)
        AddHandler FileDownloader.ProgressChanged,
            Sub(sender, e)
                ' Once a newer worker is in Tag, a replaced worker's events are dropped, so an old
                ' run cannot overwrite the row.
                If Ligne.Tag IsNot sender Then Return
                Ligne.SubItems(1).Text = e.ProgressPercentage & " %"
                Ligne.SubItems(2).Text = e.UserState
            End Sub
        AddHandler FileDownloader.RunWorkerCompleted,
            Sub(sender, e)
                If Ligne.Tag IsNot sender Then Return
                If e.Error IsNot Nothing Then
                    Ligne.SubItems(2).Text = e.Error.Message
                ElseIf e.Cancelled Then
                    Ligne.SubItems(2).Text = "Paused"
                Else
                    Ligne.SubItems(1).Text = "100 %"
                    Ligne.SubItems(2).Text = "Completed " & e.Result
                End If
            End Sub

        ' a row that is still downloading stops, then goes again
        Dim Ancien As DownloadFileAsyncExtended = Ligne.Tag
        Ligne.Tag = FileDownloader
        If Ancien IsNot Nothing AndAlso Ancien.IsBusy Then
            Ancien.CancelAsync()
            ' The new worker starts only after the old one has finished, and only if no later
            ' Download has replaced it. This keeps two workers from writing the file at once.
            AddHandler Ancien.RunWorkerCompleted, Sub() If Ligne.Tag Is FileDownloader Then FileDownloader.RunWorkerAsync(Reprise)
        Else
            FileDownloader.RunWorkerAsync(Reprise)
        End If
    End Sub

    Protected Overrides Sub OnDrawColumnHeader(ByVal e As DrawListViewColumnHeaderEventArgs)
        e.DrawDefault = True
    End Sub

    Protected Overrides Sub OnDrawSubItem(ByVal e As DrawListViewSubItemEventArgs)
        If e.ColumnIndex <> 1 Then
            e.DrawDefault = True
            Return
        End If
        e.DrawBackground()
        Dim Barre As Rectangle = e.Bounds
        Barre.Inflate(-2, -2)
        e.Graphics.DrawRectangle(Pens.Gray, Barre)
        ' Val("50 %") is 50, so the bar fills half the width, and Min keeps it from overflowing
        ' past 100.
        Barre.Width = Barre.Width * Math.Min(Val(e.SubItem.Text), 100) / 100
        e.Graphics.FillRectangle(Brushes.LimeGreen, Barre)
        TextRenderer.DrawText(e.Graphics, e.SubItem.Text, Font, e.Bounds, ForeColor)
    End Sub
End Class
