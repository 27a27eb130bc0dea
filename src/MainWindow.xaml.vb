''' <summary>
''' The main window. It lists the actions and starts the part behind an action when it is checked
''' and stops it when it is unchecked; status messages from the parts show in the tray panel.
''' </summary>
Public Class MainWindow
    ''' <summary>
    ''' WithEvents lets the Handles clause on ShowStatus subscribe to the events of each object
    ''' assigned to these fields.
    ''' </summary>
    Private WithEvents m_BackupLocal As BackupLocal
    Private WithEvents m_BackupRemote As BackupRemote
    Private WithEvents m_DetectUSB As DetectUSBdrive
    Private WithEvents m_DetectDVD As DetectDVDdrive
    Private m_TrayPanel As TrayStatusPanel
    ''' <summary>
    ''' Writes through this object save the config file at once; the LocalBackup and RemoteBackup
    ''' flags are kept there.
    ''' </summary>
    Private m_Settings As New clsPASset
    ''' <summary>
    ''' Made during field initialisation, before the constructor body runs, so the splash can show
    ''' progress while the rest loads.
    ''' </summary>
    Private m_Splash As New SplashScreen

    Public Sub New()
        Dim info As Microsoft.VisualBasic.ApplicationServices.AssemblyInfo = DirectCast(Application.Current, Application).Info
        m_Splash.tbAppTitle.Text = info.Title
        m_Splash.lblAppVersion.Content = info.Version.ToString()
        m_Splash.lblAppSlogan.Content = info.Description
        ' Six matches the six SplashStep calls in the constructor, so the bar is full when the
        ' status panel is made.
        m_Splash.pbSplashStatus.Maximum = 6
        m_Splash.Show()
        SplashStep("Loading actions")
        InitializeComponent()
        ' The handler is attached to every action in the MainActions resource, and it reacts to
        ' any PropertyChanged without checking which property changed.
        For Each action As MainAction In DirectCast(FindResource("MainActions"), MainActions)
            AddHandler action.PropertyChanged, AddressOf Action_PropertyChanged
        Next
        SplashStep("Loading local backup")
        m_BackupLocal = New BackupLocal
        SplashStep("Loading remote backup")
        m_BackupRemote = New BackupRemote
        SplashStep("Loading USB drive protection")
        m_DetectUSB = New DetectUSBdrive
        SplashStep("Loading CD/DVD drive protection")
        m_DetectDVD = New DetectDVDdrive
        SplashStep("Loading status panel")
        CreateTrayPanel()
    End Sub

    ''' <summary>
    ''' Each step shows its label and moves the bar one place.
    ''' </summary>
    Private Sub SplashStep(status As String)
        m_Splash.lblSplashStatus.Content = status
        m_Splash.pbSplashStatus.Value += 1
        Refresh(m_Splash)
    End Sub

    ''' <summary>
    ''' Called once from the constructor and again from ShowStatus whenever the panel has been
    ''' closed.
    ''' </summary>
    Private Sub CreateTrayPanel()
        m_TrayPanel = New TrayStatusPanel
        ' A panel the user closed can't be shown again; the next status makes a new one.
        AddHandler m_TrayPanel.Closed, Sub() m_TrayPanel = Nothing
    End Sub

    Private Sub MainWindow_ContentRendered(sender As Object, e As EventArgs) Handles Me.ContentRendered
        ' The splash stays until the main window has first rendered its content.
        m_Splash.Close()
    End Sub

    Private Sub Action_PropertyChanged(sender As Object, e As ComponentModel.PropertyChangedEventArgs)
        Dim action As MainAction = DirectCast(sender, MainAction)
        Select Case action.CustomAction
            Case MainAction.eCustomAction.Backup_Local
                If action.IsChecked Then
                    ' A cancelled dialog unchecks the action and returns before the service, the
                    ' folder list or the saved setting is touched.
                    Dim folder As String = AskFolder()
                    If folder Is Nothing Then
                        action.IsChecked = False
                        Exit Sub
                    End If
                    m_BackupLocal.AddBackupFolder(folder)
                    ' The flag is saved to the config file before ReloadSettings and StartService
                    ' run.
                    m_Settings.LocalBackup = True
                    m_BackupLocal.ReloadSettings()
                    m_BackupLocal.StartService()
                Else
                    ' Unchecking stops the service, empties its folder list and saves False, so
                    ' the next check starts from the one folder picked then.
                    m_BackupLocal.StopService()
                    m_BackupLocal.ClearList()
                    m_Settings.LocalBackup = False
                End If
            Case MainAction.eCustomAction.Backup_Remote
                If action.IsChecked Then
                    Dim folder As String = AskFolder()
                    If folder Is Nothing Then
                        action.IsChecked = False
                        Exit Sub
                    End If
                    m_BackupRemote.AddBackupFolder(folder)
                    m_Settings.RemoteBackup = True
                    m_BackupRemote.ReloadSettings()
                    m_BackupRemote.StartService()
                Else
                    m_BackupRemote.StopService()
                    m_BackupRemote.ClearList()
                    m_Settings.RemoteBackup = False
                End If
            Case MainAction.eCustomAction.Disable_USB_Drives
                ' The drive actions only start or stop their part; no setting is saved for them.
                If action.IsChecked Then m_DetectUSB.StartService() Else m_DetectUSB.StopService()
            Case MainAction.eCustomAction.Disable_Optical_Drives
                If action.IsChecked Then m_DetectDVD.StartService() Else m_DetectDVD.StopService()
        End Select
    End Sub

    ''' <summary>
    ''' The folder the user picks, or Nothing when the dialog is cancelled.
    ''' </summary>
    Private Function AskFolder() As String
        ' The Windows Forms dialog is disposed by Using whether or not a folder was picked.
        Using dialog As New System.Windows.Forms.FolderBrowserDialog
            If dialog.ShowDialog() = System.Windows.Forms.DialogResult.OK Then Return dialog.SelectedPath
        End Using
        Return Nothing
    End Function

    ''' <summary>
    ''' The parts raise their status on worker threads too, so it is shown through the Dispatcher.
    ''' </summary>
    Private Sub ShowStatus(status As String) Handles m_BackupLocal.BackupLocal_Status, m_BackupRemote.BackupRemote_Status, m_DetectUSB.USBdetected, m_DetectDVD.DVDdetected
        ' BeginInvoke queues the work on the UI thread and returns at once, so the raising thread
        ' is not blocked.
        Dispatcher.BeginInvoke(New Action(Sub()
                                              If m_TrayPanel Is Nothing Then CreateTrayPanel()
                                              m_TrayPanel.lblMessage.Content = status
                                              ' A panel that is already showing only gets its text
                                              ' replaced.
                                              If Not m_TrayPanel.IsVisible Then m_TrayPanel.Show()
                                          End Sub))
    End Sub

    Private Sub MainWindow_Closed(sender As Object, e As EventArgs) Handles Me.Closed
        ' Stopping the drive parts switches the drives on again.
        m_BackupLocal.StopService()
        m_BackupRemote.StopService()
        m_DetectUSB.StopService()
        m_DetectDVD.StopService()
        ' Closing the panel raises its Closed handler, which clears the field.
        If m_TrayPanel IsNot Nothing Then m_TrayPanel.Close()
    End Sub
End Class
