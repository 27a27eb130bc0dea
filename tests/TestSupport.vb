Imports System.IO
Imports System.Windows.Threading

Module TestSupport
    Function NewFolder() As String
        Dim folder As String = Path.Combine(Path.GetTempPath(), "pas-" & Guid.NewGuid().ToString("N"))
        Directory.CreateDirectory(folder)
        Return folder
    End Function

    ''' <summary>
    ''' A folder named name holding a file and a subfolder with a file.
    ''' </summary>
    Function NewSourceFolder(name As String) As String
        Dim source As String = Path.Combine(NewFolder(), name)
        Directory.CreateDirectory(Path.Combine(source, "sub"))
        File.WriteAllText(Path.Combine(source, "a.txt"), "alpha")
        File.WriteAllText(Path.Combine(source, "sub", "b.txt"), "beta")
        Return source
    End Function

    Function Today() As String
        Return DateTime.Now.ToString("yyyy-MM-dd")
    End Function

    Function EntryNames(zipPath As String) As String()
        Using zip As Ionic.Zip.ZipFile = Ionic.Zip.ZipFile.Read(zipPath)
            Return zip.Entries.Where(Function(e) Not e.IsDirectory).Select(Function(e) e.FileName).OrderBy(Function(n) n).ToArray()
        End Using
    End Function

    ''' <summary>
    ''' The "HH:mm" of the minute after now, leaving the last seconds of a minute out so that a
    ''' service started now ticks, one minute later, inside that minute.
    ''' </summary>
    Function NextMinute() As String
        If DateTime.Now.Second >= 57 Then Threading.Thread.Sleep(4000)
        Return DateTime.Now.AddMinutes(1).ToString("HH:mm")
    End Function

End Module

''' <summary>
''' Collects status events and runs the dispatcher of the thread that made it until a status
''' starting with the awaited text arrives, or 100 seconds pass.
''' </summary>
Class StatusWaiter
    Public ReadOnly Seen As New List(Of String)
    Private ReadOnly m_Ending As String
    Private ReadOnly m_Frame As New DispatcherFrame()
    Private ReadOnly m_Dispatcher As Dispatcher = Dispatcher.CurrentDispatcher

    Sub New(ending As String)
        m_Ending = ending
    End Sub

    Sub OnStatus(status As String)
        SyncLock Seen
            Seen.Add(status)
        End SyncLock
        If status.StartsWith(m_Ending) Then m_Dispatcher.BeginInvoke(DispatcherPriority.Normal, New Action(Sub() m_Frame.Continue = False))
    End Sub

    Sub Run()
        Dim timeout As New DispatcherTimer With {.Interval = TimeSpan.FromSeconds(100)}
        AddHandler timeout.Tick, Sub() m_Frame.Continue = False
        timeout.Start()
        Dispatcher.PushFrame(m_Frame)
        timeout.Stop()
    End Sub
End Class

''' <summary>
''' Debian's pyftpdlib serving a new folder on 127.0.0.1 at a free port, user "pas", password
''' "pass", until disposed.
''' </summary>
Class FtpServer
    Implements IDisposable
    Public ReadOnly Root As String = NewFolder()
    Public ReadOnly Host As String
    Private ReadOnly m_Process As Process

    Sub New()
        Dim probe As New Net.Sockets.TcpListener(Net.IPAddress.Loopback, 0)
        probe.Start()
        Dim port As Integer = CType(probe.LocalEndpoint, Net.IPEndPoint).Port
        probe.Stop()
        Host = "127.0.0.1:" & port
        m_Process = Process.Start(New ProcessStartInfo("/usr/bin/python3", "-m pyftpdlib -i 127.0.0.1 -p " & port & " -w -d " & Root & " -u pas -P pass") With {.UseShellExecute = False, .RedirectStandardError = True})
        m_Process.BeginErrorReadLine()
        For i As Integer = 1 To 100
            Try
                Using client As New Net.Sockets.TcpClient("127.0.0.1", port)
                    Return
                End Using
            Catch ex As Net.Sockets.SocketException
                Threading.Thread.Sleep(100)
            End Try
        Next
    End Sub

    Sub Dispose() Implements IDisposable.Dispose
        m_Process.Kill()
        m_Process.WaitForExit()
    End Sub
End Class
