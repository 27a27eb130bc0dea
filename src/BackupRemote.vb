Option Explicit On                                          ' Require explicit declaration of variables
Option Strict On                                            ' Enforce strict language semantics

Imports System.Threading
Imports System.Windows.Threading
Imports Utilities.FTP

''' <summary>
''' Holds a list of folders and, while the one-minute timer runs, zips and uploads them to the
''' configured FTP server whenever the start time and schedule match. Outcomes reach callers
''' only through BackupRemote_Status.
''' </summary>
Public Class BackupRemote
    Public Event BackupRemote_Status(ByVal status As String)
    Private alBackupRemote As New ArrayList
    Private WithEvents tBackup As New DispatcherTimer
    Private WithEvents PASsettings As New clsPASset
    Private m_ServiceRunning As Boolean

    ''' <summary>
    ''' Backups the folder now, call from Options.
    ''' </summary>
    ''' <param name="folderName">Name of the folder.</param>
    Public Sub BackupFolderPreview(ByVal folderName As String)
        ' Runs on the caller's thread, so the caller waits until zipping and uploading are
        ' done.
        BackupFolder(folderName)
    End Sub

    ''' <summary>
    ''' Backups the folder.
    ''' </summary>
    ''' <param name="sourcePath">The source path.</param>
    Private Sub BackupFolder(ByVal sourcePath As String)
        If Not System.IO.Directory.Exists(sourcePath) Then
            RaiseEvent BackupRemote_Status("Remote backup failed. Source folder don't exists!")
            Exit Sub
        End If
        Dim ftpConn As FTPclient
        Try
            ftpConn = New FTPclient(PASsettings.RemoteBackupHostName, PASsettings.RemoteBackupUserName, PASsettings.RemoteBackupPassword)
            ftpConn.UsePassive = PASsettings.RemoteBackupPassiveMode
            Dim str As String
            ' The yyyy-MM-dd stamp names both the remote day folder and the zip, so every run
            ' on the same day writes to the same remote path.
            str = Date.Now.ToString("yyyy-MM-dd")
            ftpConn.FtpCreateDirectory(PASsettings.RemoteBackupRemoteDir & "/" & str)

            Dim ZipBackup As String
            ZipBackup = ""
            ' GetFileNameWithoutExtension drops anything after the last dot, so a folder
            ' named "my.docs" gives the zip name "my_<stamp>.zip" in the temp folder.
            ZipBackup = IO.Path.GetTempPath & IO.Path.GetFileNameWithoutExtension(sourcePath) & "_" & str & ".zip"
            Using z As New Utilities.Zip.ZipFile(ZipBackup)
                If PASsettings.RemoteBackupZipPass.Length > 0 Then z.Password = PASsettings.RemoteBackupZipPass
                z.AddDirectory(sourcePath, IO.Path.GetFileNameWithoutExtension(sourcePath))
                z.Save()
            End Using

            Try
                ' A remote file with the same name is deleted first, so a second run on the
                ' same day replaces the first upload.
                If ftpConn.FtpFileExists(PASsettings.RemoteBackupRemoteDir & "/" & str & "/" & IO.Path.GetFileName(ZipBackup)) = True Then
                    'Remove remote file
                    ftpConn.FtpDelete(PASsettings.RemoteBackupRemoteDir & "/" & str & "/" & IO.Path.GetFileName(ZipBackup))
                End If
                ftpConn.Upload(ZipBackup, PASsettings.RemoteBackupRemoteDir & "/" & str & "/" & IO.Path.GetFileName(ZipBackup))
            Finally
                IO.File.Delete(ZipBackup) 'remove tmp
            End Try

            RaiseEvent BackupRemote_Status("Remote backup: '" & IO.Path.GetFileNameWithoutExtension(sourcePath) & "' finished.")
        Catch ex As Exception
            ' Errors from connecting, zipping or uploading get here.
            RaiseEvent BackupRemote_Status("Remote backup failed!")
            Logger.ExLogger("BackupRemote_BackupFolder", ex)
        Finally
            ftpConn = Nothing
        End Try
    End Sub

    Public ReadOnly Property Count() As Int16
        Get
            ' CShort throws OverflowException once the list holds more than 32767 entries.
            Count = CShort(alBackupRemote.Count)
        End Get
    End Property

    Public ReadOnly Property ServiceRunning() As Boolean
        Get
            ServiceRunning = m_ServiceRunning
        End Get
    End Property

    ''' <summary>
    ''' Clears the list.
    ''' </summary>
    Public Sub ClearList()
        alBackupRemote.Clear()
    End Sub

    ''' <summary>
    ''' Adds the backup folder.
    ''' </summary>
    ''' <param name="folderName">Name of the folder.</param>
    Public Sub AddBackupFolder(ByVal folderName As String)
        ' Duplicates are not checked, so a folder added twice is zipped and uploaded twice per
        ' run.
        alBackupRemote.Add(folderName)
    End Sub

    ''' <summary>
    ''' Removes the backup folder.
    ''' </summary>
    ''' <param name="folderName">Name of the folder.</param>
    Public Sub RemoveBackupFolder(ByVal folderName As String)
        If alBackupRemote.Contains(folderName) = True Then
            ' Only the first occurrence is removed if the folder was added more than once.
            alBackupRemote.Remove(folderName)
        End If
    End Sub

    ''' <summary>
    ''' Starts the backup routine.
    ''' </summary>
    Public Sub StartService()
        ' The flag keeps repeated calls from restarting the timer.
        If m_ServiceRunning = True Then Exit Sub
        'start the service buddy!
        tBackup.Interval = TimeSpan.FromMinutes(1)
        tBackup.Start()
        m_ServiceRunning = True
    End Sub

    ''' <summary>
    ''' Stops the backup routine.
    ''' </summary>
    Public Sub StopService()
        If m_ServiceRunning = False Then Exit Sub
        'Hey I'm taking a break for a while - bye bye!
        tBackup.Stop()
        m_ServiceRunning = False
    End Sub

    ''' <summary>
    ''' Ticks run on the dispatcher thread that created the timer; the upload itself runs on a
    ''' background thread so the tick returns at once.
    ''' </summary>
    Private Sub tBackup_Tick(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles tBackup.Tick
        'Check to see if there are any files or folders to be backuped.
        If alBackupRemote.Count = 0 OrElse PASsettings.RemoteBackup = False Then
            ' This stops later ticks, and the current tick ends here too.
            StopService() ' Services can self terminate :)
            Exit Sub
        End If

        'Better to do a string comparison than math when checking Time
        'Math can fail due to number rounding (especially with doubles and there using gaussian rounding method)
        'Also easier to handle timezone changes and Daylight savings with Datetiem class when doing a string comparison
        'rather than just time values.
        If (PASsettings.RemoteBackupStartTime = Date.Now.ToString("HH:mm")) Then
            ' Any other value starts no backup.
            Select Case PASsettings.RemoteBackupType ' 0= Daily, 1=Weekly 2=Fortnightly. 3=Monthly, 4=End of Month
                Case 0
                    Try 'Backup period is Daily
                        Dim t As New Thread(New ThreadStart(AddressOf DoUpload))
                        t.IsBackground = True 'Make sure the thread is a Daemon so it is easily cleaned up when the program exits
                        t.Start()
                    Catch ex As Exception
                    End Try
                Case 1
                    'backup period is weekly (also assume Monday is start of week)
                    If Date.Now.DayOfWeek = DayOfWeek.Monday Then
                        Try
                            Dim t As New Thread(New ThreadStart(AddressOf DoUpload))
                            t.IsBackground = True 'Make sure the thread is a Daemon so it is easily cleaned up when the program exits
                            t.Start()
                        Catch ex As Exception
                        End Try
                    End If
                Case 2
                    'Backup is Fortnightly: every second Sunday, counting weeks from 1 January of year 1 (a Monday)
                    If Date.Now.DayOfWeek = DayOfWeek.Sunday AndAlso (Date.Now.Date - Date.MinValue).Days \ 7 Mod 2 = 1 Then
                        Try
                            Dim t As New Thread(New ThreadStart(AddressOf DoUpload))
                            t.IsBackground = True 'Make sure the thread is a Daemon so it is easily cleaned up when the program exits
                            t.Start()
                        Catch ex As Exception
                        End Try
                    End If
                Case 3
                    'Backup is run when it's the first of the month
                    If Date.Now.Day = 1 Then
                        Try
                            Dim t As New Thread(New ThreadStart(AddressOf DoUpload))
                            t.IsBackground = True 'Make sure the thread is a Daemon so it is easily cleaned up when the program exits
                            t.Start()
                        Catch ex As Exception
                        End Try
                    End If
                Case 4
                    'Back up is run at the end of the month
                    If Date.Now.Day = Date.DaysInMonth(Date.Now.Year, Date.Now.Month) Then
                        Try
                            Dim t As New Thread(New ThreadStart(AddressOf DoUpload))
                            t.IsBackground = True 'Make sure the thread is a Daemon so it is easily cleaned up when the program exits
                            t.Start()
                        Catch ex As Exception
                        End Try
                    End If
            End Select
        End If

    End Sub

    ''' <summary>
    ''' Does the upload.
    ''' </summary>
    Private Sub DoUpload()
        Dim ftpConnBackupJob As FTPclient
        Try
            ' Taken before connecting, so the reported duration includes connect time.
            Dim aDT As DateTime = Now()
            ftpConnBackupJob = New FTPclient(PASsettings.RemoteBackupHostName, PASsettings.RemoteBackupUserName, PASsettings.RemoteBackupPassword)
            ftpConnBackupJob.UsePassive = PASsettings.RemoteBackupPassiveMode
            Dim str As String
            str = Date.Now.ToString("yyyy-MM-dd")
            ftpConnBackupJob.FtpCreateDirectory(PASsettings.RemoteBackupRemoteDir & "/" & str)

            Dim ZipBackup As String
            ZipBackup = ""
            Dim zipNames As New ArrayList

            ' A copy, so that folders added or removed meanwhile don't end the run.
            For Each s As String In alBackupRemote.ToArray()
                Try
                    ZipBackup = IO.Path.GetTempPath & IO.Path.GetFileNameWithoutExtension(s) & "_" & str & ".zip"
                    ' Folders of the same name get "(1)", "(2)", ..., so that one upload of this
                    ' run doesn't replace another.
                    Dim cnt As Integer = 1
                    While zipNames.Contains(ZipBackup)
                        ZipBackup = IO.Path.GetTempPath & IO.Path.GetFileNameWithoutExtension(s) & "(" & cnt & ")_" & str & ".zip"
                        cnt += 1
                    End While
                    zipNames.Add(ZipBackup)
                    If IO.Directory.Exists(s) = True Then
                        Using z As New Utilities.Zip.ZipFile(ZipBackup)
                            If PASsettings.RemoteBackupZipPass.Length > 0 Then
                                z.Password = PASsettings.RemoteBackupZipPass
                            End If
                            z.AddDirectory(s, IO.Path.GetFileNameWithoutExtension(s))
                            z.Save()
                        End Using
                    Else
                        RaiseEvent BackupRemote_Status("Remote backup failed. Source folder don't exists!")
                        Continue For
                    End If
                Catch ex As Exception
                    RaiseEvent BackupRemote_Status("Remote backup failed!")
                    Logger.ExLogger("BackupRemote_DoUpload", ex)
                    Continue For
                End Try

                Try
                    If ftpConnBackupJob.FtpFileExists(PASsettings.RemoteBackupRemoteDir & "/" & str & "/" & IO.Path.GetFileName(ZipBackup)) = True Then
                        'Remove remote file
                        ftpConnBackupJob.FtpDelete(PASsettings.RemoteBackupRemoteDir & "/" & str & "/" & IO.Path.GetFileName(ZipBackup))
                    End If
                    ftpConnBackupJob.Upload(ZipBackup, PASsettings.RemoteBackupRemoteDir & "/" & str & "/" & IO.Path.GetFileName(ZipBackup))

                    RaiseEvent BackupRemote_Status("Remote backup: '" & IO.Path.GetFileNameWithoutExtension(s) & "' finished.")
                Catch ex As Exception
                    RaiseEvent BackupRemote_Status("Remote backup failed!")
                End Try

                ' The temp zip is deleted whether or not the upload succeeded.
                IO.File.Delete(ZipBackup) 'remove tmp
            Next

            Dim endDT As DateTime = Now()
            Dim BackupTimer As TimeSpan
            BackupTimer = endDT.Subtract(aDT)

            Dim Message As String = ""
            ' Hours, Minutes and Seconds are components, not totals: 42 s shows "42s", 65 s
            ' shows "1m 5s", and 1 h 5 m 3 s shows "1h 5m 3s" after the next line.
            If BackupTimer.Minutes > 0 Then Message = BackupTimer.Minutes & "m " & BackupTimer.Seconds & "s" Else Message = BackupTimer.Seconds & "s"
            If BackupTimer.Hours > 0 Then Message = BackupTimer.Hours & "h " & BackupTimer.Minutes & "m " & BackupTimer.Seconds & "s"

            RaiseEvent BackupRemote_Status("Remote backup ended at: " & DateTime.Now.ToString("dd.MM.yyyy HH:mm:ss") & ". Took: " & Message)
        Catch ex As Exception
            RaiseEvent BackupRemote_Status("Error during local backup! Error: " & ex.Message)
            Logger.ExLogger("BackupRemote_DoUpload", ex)
        Finally
            ftpConnBackupJob = Nothing
        End Try
    End Sub

    ''' <summary>
    ''' Handles the SettingsChanged event of the PASsettings control.
    ''' </summary>
    ''' <param name="SettingsPart">The settings part.</param>
    Private Sub PASsettings_SettingsChanged(ByVal SettingsPart As clsPASset.eSettingsEventChanged) Handles PASsettings.SettingsChanged
        ' Only remote backup changes trigger a reload here; other groups take effect after
        ' ReloadSettings is called.
        If SettingsPart = clsPASset.eSettingsEventChanged.RemoteBackupSettings Then 'need to check all settings that affects backup
            PASsettings.ReloadSettings()
        End If
    End Sub

    ''' <summary>
    ''' Reloads the settings.
    ''' </summary>
    Public Sub ReloadSettings()
        PASsettings.ReloadSettings()
    End Sub

End Class
