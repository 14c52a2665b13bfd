''' <summary>
''' Help dialog: a short help text and the support link, which opens the URL setting. CheckVersion
''' sets the link's text before showing it, so the text is left as the caller set it.
''' </summary>
Public Class Form2

    Private Sub lnkSupport_LinkClicked(sender As Object, e As LinkLabelLinkClickedEventArgs) Handles lnkSupport.LinkClicked
        Try
            Process.Start(My.Settings.URL)
        Catch ex As System.ComponentModel.Win32Exception
            ' Mono on Linux hands no URL to the desktop, so its opener xdg-open is asked instead.
            Process.Start("xdg-open", My.Settings.URL)
        End Try
    End Sub

End Class
