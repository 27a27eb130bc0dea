Imports System.IO
Imports Xunit

''' <summary>
''' These tests use the real config file and log, so any setting written here stays in the file for
''' later tests unless it is written back.
''' </summary>
Public Class BackupLocalTests
    <Fact>
    Public Sub BackupFolderPreviewZipsIntoDatedFolderAndCountsUpNames()
        Dim settings As New clsPASset()
        ' Written before BackupLocal is made, so the empty zip password is already in the file
        ' when the backup is created.
        settings.LocalBackupZipPass = ""
        Dim source As String = NewSourceFolder("Docs")
        Dim dest As String = NewFolder()
        Dim backup As New BackupLocal()
        Dim statuses As New List(Of String)
        AddHandler backup.BackupLocal_Status, Sub(s) statuses.Add(s)

        ' Two runs of the same source on one day: the first writes Docs_ plus the date, the second
        ' Docs(1)_ plus the date, leaving the first zip in place.
        backup.BackupFolderPreview(source, dest)
        backup.BackupFolderPreview(source, dest)

        Dim first As String = Path.Combine(dest, Today(), "Docs_" & Today() & ".zip")
        ' Entries are rooted at the source folder's name, with the subfolder path kept inside it.
        Assert.Equal({"Docs/a.txt", "Docs/sub/b.txt"}, EntryNames(first))
        Assert.True(File.Exists(Path.Combine(dest, Today(), "Docs(1)_" & Today() & ".zip")))
        Assert.Equal({"Local backup: 'Docs' finished.", "Local backup: 'Docs' finished."}, statuses)
    End Sub

    <Fact>
    Public Sub ZipPasswordSettingProtectsTheEntries()
        Dim settings As New clsPASset()
        ' Restored to empty in Finally, so later tests make unprotected zips even if an assert
        ' throws.
        settings.LocalBackupZipPass = "s3cret"
        Try
            Dim dest As String = NewFolder()
            Dim backup As New BackupLocal()
            backup.BackupFolderPreview(NewSourceFolder("Secret"), dest)

            Using zip As Ionic.Zip.ZipFile = Ionic.Zip.ZipFile.Read(Path.Combine(dest, Today(), "Secret_" & Today() & ".zip"))
                Dim entry As Ionic.Zip.ZipEntry = zip("Secret/a.txt")
                ' Reading the entry without a password and with a wrong one both throw
                ' BadPasswordException; only the set password gives back the text alpha.
                Assert.Throws(Of Ionic.Zip.BadPasswordException)(Sub() entry.Extract(New MemoryStream()))
                Assert.Throws(Of Ionic.Zip.BadPasswordException)(Sub() entry.ExtractWithPassword(New MemoryStream(), "wrong"))
                Dim plain As New MemoryStream()
                entry.ExtractWithPassword(plain, "s3cret")
                Assert.Equal("alpha", Text.Encoding.ASCII.GetString(plain.ToArray()))
            End Using
        Finally
            settings.LocalBackupZipPass = ""
        End Try
    End Sub

    <Fact>
    Public Sub MissingFoldersAndFailuresAreReportedAndLogged()
        Dim backup As New BackupLocal()
        Dim statuses As New List(Of String)
        AddHandler backup.BackupLocal_Status, Sub(s) statuses.Add(s)
        Dim source As String = NewSourceFolder("Docs")
        Dim dest As String = NewFolder()

        ' A missing source and a missing destination give their own messages, each naming which
        ' folder is absent.
        backup.BackupFolderPreview(Path.Combine(dest, "missing"), dest)
        backup.BackupFolderPreview(source, Path.Combine(dest, "missing"))
        ' A file where the dated folder should go makes the backup itself fail.
        File.WriteAllText(Path.Combine(dest, Today()), "")
        backup.BackupFolderPreview(source, dest)

        Assert.Equal({"Local backup failed. Source folder don't exists!",
                      "Local backup failed. Destination folder don't exists!",
                      "Local backup failed!"}, statuses)
        Dim log As String = Path.Combine(Environment.GetFolderPath(Environment.SpecialFolder.LocalApplicationData), "PASforPC", "PASforPC.log")
        ' The logged line starts with today's date and carries the source tag and the exception's
        ' full type name.
        Assert.Contains(File.ReadAllLines(log), Function(line) line.StartsWith(DateTime.Now.ToString("yyyy-MM-dd")) AndAlso line.Contains("BackupLocal_BackupFolder: System.IO.IOException"))
    End Sub

    <Fact>
    Public Sub ScheduledServiceBacksUpListedFoldersAtStartTime()
        Dim settings As New clsPASset()
        Dim target As String = NewFolder()
        settings.LocalBackupTargetFolder = target
        settings.LocalBackupType = 0
        settings.LocalBackupZipPass = ""
        settings.LocalBackup = True
        ' A start time in the next minute lets the scheduled run fire while the test waits.
        settings.LocalBackupStartTime = NextMinute()

        ' A service with nothing to back up stops itself at its first tick.
        Dim idle As New BackupLocal()
        ' The idle service is started with an empty folder list and is checked at the end to be no
        ' longer running.
        idle.ReloadSettings()
        idle.StartService()
        Dim backup As New BackupLocal()
        backup.AddBackupFolder(NewSourceFolder("One"))
        backup.AddBackupFolder(NewSourceFolder("Two"))
        ' A folder that does not exist sits third in the list, so its failure message is the third
        ' status.
        backup.AddBackupFolder(Path.Combine(NewFolder(), "Gone"))
        backup.ReloadSettings()
        ' The waiter is keyed on the status that ends a run.
        Dim waiter As New StatusWaiter("Local backup ended at:")
        AddHandler backup.BackupLocal_Status, AddressOf waiter.OnStatus
        backup.StartService()
        Try
            waiter.Run()
        Finally
            ' Stopping the service and saving False happen even when waiting throws, so the
            ' scheduled backup does not stay on in the file.
            backup.StopService()
            settings.LocalBackup = False
        End Try

        ' Four statuses: two finished, the failure for the missing folder, then the end of the
        ' run.
        Assert.Equal(4, waiter.Seen.Count)
        Assert.Equal("Local backup failed. Source folder don't exists!", waiter.Seen(2))
        Assert.StartsWith("Local backup ended at:", waiter.Seen(3))
        Assert.True(File.Exists(Path.Combine(target, Today(), "One_" & Today() & ".zip")))
        Assert.True(File.Exists(Path.Combine(target, Today(), "Two_" & Today() & ".zip")))
        Assert.False(idle.ServiceRunning)
    End Sub
End Class
