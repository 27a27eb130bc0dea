Imports System.IO

''' <summary>
''' Appends errors to PASforPC.log in the PASforPC folder of the user's local application data.
''' </summary>
Public Module Logger
    Private ReadOnly LogLock As New Object

    ''' <summary>
    ''' Writes one dated line with the source, the exception's type and its message. Safe to call
    ''' from worker threads; a failure to write is swallowed.
    ''' </summary>
    Public Sub ExLogger(source As String, ex As Exception)
        Try
            Dim logFolder As String = Path.Combine(Environment.GetFolderPath(Environment.SpecialFolder.LocalApplicationData), "PASforPC")
            SyncLock LogLock
                Directory.CreateDirectory(logFolder)
                File.AppendAllText(Path.Combine(logFolder, "PASforPC.log"), DateTime.Now.ToString("yyyy-MM-dd HH:mm:ss") & " " & source & ": " & ex.GetType().ToString() & " - " & ex.Message & Environment.NewLine)
            End SyncLock
        Catch
        End Try
    End Sub
End Module
