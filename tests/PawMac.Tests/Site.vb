Imports System.IO
Imports System.Net.Sockets

''' <summary>
''' Serves a copy of stubs/site, with extra version pages, on 127.0.0.1:8642 (where the program's
''' settings point) through Python's http.server, and keeps the server's request log.
''' </summary>
Public NotInheritable Class Site
    Implements IDisposable

    ''' <summary>
    ''' Each instance gets a fresh folder named with a GUID, which Dispose deletes.
    ''' </summary>
    Public ReadOnly Folder As String = Path.Combine(Path.GetTempPath(), "pawmacsite" & Guid.NewGuid().ToString("N"))
    ''' <summary>
    ''' Access is locked because the error-data handler runs on the process reader's thread while
    ''' Log is called from the test thread.
    ''' </summary>
    Private ReadOnly requests As New Text.StringBuilder
    Private ReadOnly server As Process

    Sub New()
        Directory.CreateDirectory(Folder)
        For Each page In Directory.GetFiles(Path.Combine(Harness.Root, "stubs", "site"))
            File.Copy(page, Path.Combine(Folder, Path.GetFileName(page)))
        Next
        ' http.server writes its request log to standard error, which is why that stream is read.
        ' Standard output is redirected but never read.
        server = Process.Start(New ProcessStartInfo("python3", "-m http.server 8642 --bind 127.0.0.1 --directory " & Folder) With {
                               .UseShellExecute = False, .RedirectStandardError = True, .RedirectStandardOutput = True})
        AddHandler server.ErrorDataReceived, Sub(s, e)
                                                 SyncLock requests
                                                     requests.AppendLine(e.Data)
                                                 End SyncLock
                                             End Sub
        server.BeginErrorReadLine()
        ' Polls every 100 ms until the port accepts a connection. Once 15 seconds have passed the
        ' filter no longer matches, and the SocketException leaves the constructor.
        Dim until As Date = Date.Now.AddSeconds(15)
        Do
            Try
                Using client As New TcpClient("127.0.0.1", 8642)
                    Exit Do
                End Using
            Catch ex As SocketException When Date.Now < until
                Threading.Thread.Sleep(100)
            End Try
        Loop
    End Sub

    Public Function Log() As String
        SyncLock requests
            Return requests.ToString()
        End SyncLock
    End Function

    Public Sub Dispose() Implements IDisposable.Dispose
        ' Waiting for the exit after Kill means the folder is deleted only once the server has
        ' stopped.
        server.Kill()
        server.WaitForExit()
        Directory.Delete(Folder, True)
    End Sub

End Class
