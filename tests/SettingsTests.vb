Imports Xunit

Public Class SettingsTests
    <Fact>
    Public Sub ValueSetThroughOneInstanceIsReadByAnotherAfterReload()
        ' Two separate instances: the reader sees the writer's values only after ReloadSettings,
        ' so writes must reach a store both read.
        Dim writer As New clsPASset()
        Dim reader As New clsPASset()
        Dim parts As New List(Of clsPASset.eSettingsEventChanged)
        AddHandler writer.SettingsChanged, Sub(part) parts.Add(part)

        ' A fresh GUID ensures the reader's stale value differs before reload.
        Dim folder As String = "target-" & Guid.NewGuid().ToString()
        writer.LocalBackupTargetFolder = folder
        writer.RemoteBackupType = 3
        Assert.NotEqual(folder, reader.LocalBackupTargetFolder)
        reader.ReloadSettings()
        Assert.Equal(folder, reader.LocalBackupTargetFolder)
        Assert.Equal(3, reader.RemoteBackupType)
        ' One event per setter, in assignment order.
        Assert.Equal("LocalBackupSettings,RemoteBackupSettings", String.Join(",", parts))
        writer.RemoteBackupType = 0
    End Sub
End Class
