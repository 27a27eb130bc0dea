Imports Xunit

Public Class MainActionsTests
    <Fact>
    Public Sub ListsThirteenActionsInOrderUncheckedAndAnnouncesChecking()
        Dim actions As New MainActions()
        ' Order matters: Assert.Equal compares the two arrays element by element, so any
        ' reordering in MainActions fails the test.
        Dim expected As MainAction.eCustomAction() = {
            MainAction.eCustomAction.Block_Application, MainAction.eCustomAction.Protect_Application,
            MainAction.eCustomAction.Backup_Local, MainAction.eCustomAction.Backup_Remote,
            MainAction.eCustomAction.Block_Website, MainAction.eCustomAction.Protect_Folder,
            MainAction.eCustomAction.Hide_Folder, MainAction.eCustomAction.Disable_USB_Drives,
            MainAction.eCustomAction.Disable_Optical_Drives, MainAction.eCustomAction.Disable_Networks,
            MainAction.eCustomAction.Block_Volume_Control, MainAction.eCustomAction.Block_Service,
            MainAction.eCustomAction.Protect_Service}
        Assert.Equal(expected, actions.Select(Function(a) a.CustomAction).ToArray())
        ' Index 2 is Backup_Local in the expected order, so this pins that action's display title.
        Assert.Equal("BACKUP LOCAL", actions(2).Title)
        ' Every action starts unchecked.
        Assert.All(actions, Sub(a) Assert.False(a.IsChecked))

        Dim changed As String = Nothing
        ' The handler keeps the last property name raised; if setting IsChecked raises no event,
        ' changed stays Nothing and the final assertion fails.
        AddHandler actions(2).PropertyChanged, Sub(s, e) changed = e.PropertyName
        actions(2).IsChecked = True
        Assert.True(actions(2).IsChecked)
        Assert.Equal("IsChecked", changed)
    End Sub
End Class
