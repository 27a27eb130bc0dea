' Keeps a list of folder paths and zips them into a date-named subfolder of the configured target
' folder, one zip per folder. Once started, a one-minute dispatcher timer compares the current
' time and day with the schedule in the settings, and on a match starts a background thread that
' zips every listed folder. BackupFolderPreview zips a single folder at once on the caller's
' thread. Results and failures are reported through the BackupLocal_Status event instead of being
' thrown. The timer stops itself when the list is empty or local backup is off, so StartService
' must be called again afterwards.
Imports System.Collections, System.Threading, System.ComponentModel, System.Management
Imports System.Net, System.IO, System.Runtime.Serialization.Formatters.Binary, System.Reflection

Public Class BackupLocal
    ''' <summary>
    ''' Folder paths to back up. Adding does not check for duplicates, so a path added twice is
    ''' zipped twice per run.
    ''' </summary>
    Private alBackupLocal As New ArrayList
    Public Event BackupLocal_Status(status As String)
    ''' <summary>
    ''' Ticks arrive on the dispatcher thread that created this object, so the schedule check runs
    ''' there and only the zipping moves to a worker thread.
    ''' </summary>
    Private WithEvents tBackup As New System.Windows.Threading.DispatcherTimer
    ''' <summary>
    ''' Supplies the target folder, zip password, start time and schedule type, and raises
    ''' SettingsChanged.
    ''' </summary>
    Private WithEvents PASsettings As New clsPASset
    Private m_ServiceRunning As Boolean

    ''' ----------------------------------------------------------------------------------------------------
    ''' <summary>
    ''' Back up a single folder into the destination folder
    ''' </summary>
    ''' <param name="sourcePath">Folder to back up</param>
    ''' <param name="destinationPath">Folder where the backup is stored</param>
    ''' ----------------------------------------------------------------------------------------------------
    Public Sub BackupFolderPreview(sourcePath As String, destinationPath As String)
        ' Runs synchronously, so the caller waits until the zip is saved or a failure status is
        ' raised.
        BackupFolder(sourcePath, destinationPath)
    End Sub
    ''' ----------------------------------------------------------------------------------------------------
    ''' <summary>
    ''' Zip the source folder into a dated subfolder of the destination folder
    ''' </summary>
    ''' <param name="sourcePath">Folder to back up</param>
    ''' <param name="destinationPath">Folder where the backup is stored</param>
    ''' ----------------------------------------------------------------------------------------------------
    Private Sub BackupFolder(sourcePath As String, destinationPath As String)
        ' Failed checks raise a status message and return without creating anything.
        If Not Directory.Exists(sourcePath) Then
            RaiseEvent BackupLocal_Status("Local backup failed. Source folder don't exists!")
            Exit Sub
        End If
        If Not Directory.Exists(destinationPath) Then
            RaiseEvent BackupLocal_Status("Local backup failed. Destination folder don't exists!")
            Exit Sub
        End If
        Try
            ' For example, a target folder "Backups" becomes "Backups\yyyy-MM-dd" for today's
            ' date; CreateDirectory leaves an existing folder as it is.
            destinationPath = destinationPath + "\" + DateTime.Now.ToString("yyyy-MM-dd")
            Directory.CreateDirectory(destinationPath)
            Dim cnt As Short = 1
            Dim trgZip As String = destinationPath + "\" + Path.GetFileNameWithoutExtension(sourcePath) + "_" + DateTime.Now.ToString("yyyy-MM-dd") + ".zip"
            ' Avoids overwriting an earlier backup of the same day: "Data_yyyy-MM-dd.zip" is tried
            ' first, then "Data(1)_yyyy-MM-dd.zip", "Data(2)_yyyy-MM-dd.zip" and so on until a
            ' free name is found.
            While (File.Exists(trgZip))
                trgZip = destinationPath & "\" & Path.GetFileNameWithoutExtension(sourcePath) & "(" & cnt & ")_" & DateTime.Now.ToString("yyyy-MM-dd") & ".zip"
                cnt += 1
            End While
            Using zip As New Utilities.Zip.ZipFile(trgZip)
                ' With an empty password the zip is written without one.
                If PASsettings.LocalBackupZipPass.Length > 0 Then
                    zip.Password = PASsettings.LocalBackupZipPass
                End If
                ' Files go under a top-level entry named after the source folder, so unpacking
                ' recreates that folder.
                zip.AddDirectory(sourcePath, Path.GetFileNameWithoutExtension(sourcePath))
                zip.Save()
            End Using
            RaiseEvent BackupLocal_Status("Local backup: '" + Path.GetFileNameWithoutExtension(sourcePath) + "' finished.")
        Catch ex As Exception
            RaiseEvent BackupLocal_Status("Local backup failed!")
            Logger.ExLogger("BackupLocal_BackupFolder", ex)
        End Try
    End Sub

    Public ReadOnly Property Count() As Short
        Get
            Return alBackupLocal.Count
        End Get
    End Property

    Public ReadOnly Property ServiceRunning As Boolean
        Get
            Return m_ServiceRunning
        End Get
    End Property

    Public Sub ClearList()
        alBackupLocal.Clear()
    End Sub

    Public Sub AddBackupFolder(folderName As String)
        alBackupLocal.Add(folderName)
    End Sub

    Public Sub RemoveBackupFolder(folderName As String)
        ' Remove drops only the first matching entry, so a duplicated path needs one call per
        ' copy.
        If alBackupLocal.Contains(folderName) Then
            alBackupLocal.Remove(folderName)
        End If
    End Sub
    Public Sub StartService()
        If m_ServiceRunning = False Then
            ' The one-minute interval lets the HH:mm comparison in tBackup_Tick land on the
            ' configured minute.
            tBackup.Interval = TimeSpan.FromMinutes(1)
            tBackup.Start()
            m_ServiceRunning = True
        End If
    End Sub
    Public Sub StopService()
        If m_ServiceRunning = True Then
            tBackup.Stop()
            m_ServiceRunning = False
        End If
    End Sub

    Private Sub tBackup_Tick(sender As Object, e As EventArgs) Handles tBackup.Tick
        ' Stops further ticks and this one when there is nothing to back up or local backup is off.
        If alBackupLocal.Count = 0 OrElse PASsettings.LocalBackup = False Then
            ' StopService also clears m_ServiceRunning, so a later StartService call restarts the
            ' timer.
            StopService()
            Exit Sub
        End If
        ' The setting is compared as text, so it must use the 24-hour "HH:mm" form; "02:30"
        ' matches only ticks during that minute.
        If PASsettings.LocalBackupStartTime = DateTime.Now.ToString("HH:mm") Then
            ' 0 runs daily, 1 on Mondays, 2 on Sundays, 3 on the first of the month, and 4 on the
            ' last day of the month; any other value never starts a backup.
            Select Case PASsettings.LocalBackupType
                Case 0
                    Try
                        Dim BackupThread As New Thread(AddressOf DoBackup)
                        ' A background thread does not keep the process alive if the application
                        ' exits during a backup.
                        BackupThread.IsBackground = True
                        BackupThread.Start()
                    Catch ex As Exception
                    End Try
                Case 1
                    If DateTime.Now.DayOfWeek = DayOfWeek.Monday Then
                        Try
                            Dim BackupThread As New Thread(AddressOf DoBackup)
                            BackupThread.IsBackground = True
                            BackupThread.Start()
                        Catch ex As Exception
                        End Try
                    End If
                Case 2
                    If DateTime.Now.DayOfWeek = DayOfWeek.Sunday Then
                        Try
                            Dim BackupThread As New Thread(AddressOf DoBackup)
                            BackupThread.IsBackground = True
                            BackupThread.Start()
                        Catch ex As Exception
                        End Try
                    End If
                Case 3
                    If DateTime.Now.Day = 1 Then
                        Try
                            Dim BackupThread As New Thread(AddressOf DoBackup)
                            BackupThread.IsBackground = True
                            BackupThread.Start()
                        Catch ex As Exception
                        End Try
                    End If
                Case 4
                    ' DaysInMonth gives the real month length, for example 29 for February in a
                    ' leap year, so case 4 works in every month.
                    If DateTime.Now.Day = DateTime.DaysInMonth(DateTime.Now.Year, DateTime.Now.Month) Then
                        Try
                            Dim BackupThread As New Thread(AddressOf DoBackup)
                            BackupThread.IsBackground = True
                            BackupThread.Start()
                        Catch ex As Exception
                        End Try
                    End If
                Case Else
            End Select
        End If
    End Sub

    Private Sub DoBackup()
        ' Checked once before the loop; if the target is missing, no folder is attempted.
        If Not Directory.Exists(PASsettings.LocalBackupTargetFolder) Then
            RaiseEvent BackupLocal_Status("Local backup failed. Destination folder don't exists!")
            Exit Sub
        End If
        Try
            Dim tStamp As DateTime = DateTime.Now
            Dim trgDir As String = PASsettings.LocalBackupTargetFolder + "\" + DateTime.Now.ToString("yyyy-MM-dd")
            Directory.CreateDirectory(trgDir)
            ' The counter is not reset for each folder, so if one folder used suffixes (1) and
            ' (2), the next colliding folder starts at (3).
            Dim cnt As Short = 1
            ' A copy, so that folders added or removed meanwhile don't end the run.
            For Each e As String In alBackupLocal.ToArray()
                ' A failure here is caught for this folder alone, and the loop goes on with the
                ' next one.
                Try
                    Dim trgZip As String = trgDir + "\" + Path.GetFileNameWithoutExtension(e) + "_" + DateTime.Now.ToString("yyyy-MM-dd") + ".zip"
                    While (File.Exists(trgZip))
                        trgZip = trgDir & "\" & Path.GetFileNameWithoutExtension(e) & "(" & cnt & ")_" & DateTime.Now.ToString("yyyy-MM-dd") & ".zip"
                        cnt += 1
                    End While
                    If Directory.Exists(e) Then
                        Using zip As New Utilities.Zip.ZipFile(trgZip)
                            If PASsettings.LocalBackupZipPass.Length > 0 Then
                                zip.Password = PASsettings.LocalBackupZipPass
                            End If
                            zip.AddDirectory(e, Path.GetFileNameWithoutExtension(e))
                            zip.Save()
                        End Using
                        RaiseEvent BackupLocal_Status("Local backup: '" + Path.GetFileNameWithoutExtension(e) + "' finished.")
                    Else
                        ' A missing source folder is reported and skipped.
                        RaiseEvent BackupLocal_Status("Local backup failed. Source folder don't exists!")
                    End If
                Catch ex As Exception
                    RaiseEvent BackupLocal_Status("Local backup failed!")
                    Logger.ExLogger("BackupLocal_DoBackup1", ex)
                End Try
            Next e
            Dim StopTime As DateTime = Now
            Dim sp As TimeSpan = StopTime.Subtract(tStamp)
            Dim ExeTime As String
            ' The text uses the Hours, Minutes and Seconds components of the span: 42 seconds
            ' gives "42s", and 3 minutes 5 seconds gives "3m 5s".
            If sp.Minutes > 0 Then
                ExeTime = sp.Minutes & "m " & sp.Seconds & "s"
            Else
                ExeTime = sp.Seconds & "s"
            End If
            ' Checked last so it replaces the text above; 2 hours 0 minutes 7 seconds gives "2h 0m
            ' 7s", not "7s".
            If sp.Hours > 0 Then
                ExeTime = sp.Hours & "h " & sp.Minutes & "m " & sp.Seconds & "s"
            End If
            RaiseEvent BackupLocal_Status("Local backup ended at: " + DateTime.Now.ToString("dd.MM.yyyy HH:mm:ss") + ". Took: " + ExeTime)
        Catch ex As Exception
            ' Reached only for failures outside the per-folder handler, such as the dated folder
            ' not being created.
            RaiseEvent BackupLocal_Status("Error during local backup! Error: " + ex.Message)
            Logger.ExLogger("BackupLocal_DoBackup2", ex)
        End Try
    End Sub

    Private Sub PASsettings_SettingsChanged(SettingsPart As clsPASset.eSettingsEventChanged) Handles PASsettings.SettingsChanged
        ' Other settings parts are ignored, so unrelated changes don't trigger a reload.
        If SettingsPart = clsPASset.eSettingsEventChanged.LocalBackupSettings Then
            PASsettings.ReloadSettings()
        End If
    End Sub

    Public Sub ReloadSettings()
        ' Lets callers force a reload; the next tick and backup use the new values.
        PASsettings.ReloadSettings()
    End Sub

End Class
