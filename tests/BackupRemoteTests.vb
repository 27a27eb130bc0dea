Imports System.IO
Imports Xunit

Public Class BackupRemoteTests
    ''' <summary>
    ''' Writes every remote setting through a separate settings object and makes the backups folder
    ''' under the server's root, which the asserts read uploads from.
    ''' </summary>
    Private Shared Sub PointSettingsAt(server As FtpServer, password As String)
        Dim settings As New clsPASset()
        settings.RemoteBackupHostName = server.Host
        settings.RemoteBackupUserName = "pas"
        settings.RemoteBackupPassword = password
        settings.RemoteBackupPassiveMode = True
        settings.RemoteBackupRemoteDir = "backups"
        settings.RemoteBackupZipPass = ""
        Directory.CreateDirectory(Path.Combine(server.Root, "backups"))
    End Sub

    <Fact>
    Public Sub BackupFolderPreviewUploadsIntoDatedFolderAndReplacesSameDayZip()
        Using server As New FtpServer()
            PointSettingsAt(server, "pass")
            Dim source As String = NewSourceFolder("Docs")
            ' Made after the settings are written, so it starts with the server's host and
            ' credentials already in the file.
            Dim backup As New BackupRemote()
            Dim statuses As New List(Of String)
            AddHandler backup.BackupRemote_Status, Sub(s) statuses.Add(s)

            backup.BackupFolderPreview(source)
            Dim uploaded As String = Path.Combine(server.Root, "backups", Today(), "Docs_" & Today() & ".zip")
            Assert.Equal({"Docs/a.txt", "Docs/sub/b.txt"}, EntryNames(uploaded))

            ' A new file added before the second run shows up in the same zip path, so a same-day
            ' preview replaces the earlier upload instead of counting up a name.
            File.WriteAllText(Path.Combine(source, "c.txt"), "gamma")
            backup.BackupFolderPreview(source)
            Assert.Equal({"Docs/a.txt", "Docs/c.txt", "Docs/sub/b.txt"}, EntryNames(uploaded))
            Assert.Equal({"Remote backup: 'Docs' finished.", "Remote backup: 'Docs' finished."}, statuses)
        End Using
    End Sub

    <Fact>
    Public Sub RefusedLoginMissingSourceAndFailedUploadFail()
        Using server As New FtpServer()
            ' The wrong password makes the server refuse the login, which is reported only as the
            ' general failure.
            PointSettingsAt(server, "wrong")
            Dim backup As New BackupRemote()
            Dim statuses As New List(Of String)
            AddHandler backup.BackupRemote_Status, Sub(s) statuses.Add(s)

            backup.BackupFolderPreview(NewSourceFolder("Docs"))
            backup.BackupFolderPreview(Path.Combine(NewFolder(), "missing"))
            ' A remote folder that isn't on the server makes the upload fail.
            PointSettingsAt(server, "pass")
            Dim settings As New clsPASset()
            settings.RemoteBackupRemoteDir = "missing"
            ' The dir is saved through another instance, and the backup's ReloadSettings follows
            ' so the new dir is read before the run.
            backup.ReloadSettings()
            backup.BackupFolderPreview(NewSourceFolder("Docs"))

            Assert.Equal({"Remote backup failed!", "Remote backup failed. Source folder don't exists!", "Remote backup failed!"}, statuses)
            ' None of the three failed runs leaves a dated folder under backups.
            Assert.False(Directory.Exists(Path.Combine(server.Root, "backups", Today())))
        End Using
    End Sub

    <Fact>
    Public Sub ScheduledServiceUploadsListedFoldersAtStartTime()
        Using server As New FtpServer()
            PointSettingsAt(server, "pass")
            Dim settings As New clsPASset()
            settings.RemoteBackupType = 0
            settings.RemoteBackup = True
            settings.RemoteBackupStartTime = NextMinute()

            Dim backup As New BackupRemote()
            ' A folder uploaded earlier today and gone since keeps its upload.
            Dim gone As String = NewSourceFolder("Gone")
            ' Gone is uploaded by a preview and then deleted, so the scheduled run finds it
            ' missing while its earlier zip is still on the server.
            backup.BackupFolderPreview(gone)
            Directory.Delete(gone, True)
            backup.AddBackupFolder(NewSourceFolder("One"))
            ' Two separate source folders with the same name One are listed.
            backup.AddBackupFolder(NewSourceFolder("One"))
            backup.AddBackupFolder(NewSourceFolder("Two"))
            backup.AddBackupFolder(gone)
            backup.ReloadSettings()
            Dim waiter As New StatusWaiter("Remote backup ended at:")
            AddHandler backup.BackupRemote_Status, AddressOf waiter.OnStatus
            backup.StartService()
            Try
                waiter.Run()
            Finally
                backup.StopService()
                settings.RemoteBackup = False
            End Try

            ' Statuses come in list order: both One folders, Two, then the missing Gone, with the
            ' end of the run fifth.
            Assert.Equal({"Remote backup: 'One' finished.", "Remote backup: 'One' finished.", "Remote backup: 'Two' finished.",
                          "Remote backup failed. Source folder don't exists!"}, waiter.Seen.Take(4))
            Assert.StartsWith("Remote backup ended at:", waiter.Seen(4))
            Dim uploaded As String = Path.Combine(server.Root, "backups", Today())
            Assert.Equal({"One/a.txt", "One/sub/b.txt"}, EntryNames(Path.Combine(uploaded, "One_" & Today() & ".zip")))
            ' The second folder named One doesn't replace the first.
            Assert.Equal({"One/a.txt", "One/sub/b.txt"}, EntryNames(Path.Combine(uploaded, "One(1)_" & Today() & ".zip")))
            Assert.True(File.Exists(Path.Combine(uploaded, "Two_" & Today() & ".zip")))
            Assert.True(File.Exists(Path.Combine(uploaded, "Gone_" & Today() & ".zip")))
        End Using
    End Sub
End Class
