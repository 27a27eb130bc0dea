''' <summary>
''' Switches every device of one fixed device class off when monitoring starts or a drive arrives,
''' and back on when monitoring stops. Each step is reported as text through DVDdetected.
''' </summary>
Public Class DetectDVDdrive
    Private myDVDDeviceDetector As DriveDetector
    Public Event DVDdetected(ByVal status As String)
    Private thrDeviceEnabler As Threading.Thread
    Private m_ServiceConfirmed As Boolean
    Private m_ServiceRunning As Boolean

    Public Property ServiceConfirmed As Boolean
        Get
            Return m_ServiceConfirmed
        End Get
        Set(value As Boolean)
            m_ServiceConfirmed = value
        End Set
    End Property

    Public ReadOnly Property ServiceRunning As Boolean
        Get
            Return m_ServiceRunning
        End Get
    End Property

    Public Sub StartService()
        If Not m_ServiceRunning Then
            Try
                'disable device (set false for disable, true for enable)
                'use always another thread to enable disable
                thrDeviceEnabler = New Threading.Thread(AddressOf DVDDeviceEnable)
                thrDeviceEnabler.Name = "disable"
                ' A background thread does not keep the process alive, so a scan still running at
                ' exit is cut off.
                thrDeviceEnabler.IsBackground = True
                thrDeviceEnabler.Start()
                myDVDDeviceDetector = New DriveDetector
                'call enable on detecting

                AddHandler myDVDDeviceDetector.DeviceArrived, AddressOf DVDDeviceDetector_DeviceArrived
                m_ServiceRunning = True
            Catch ex As Exception
                Logger.ExLogger("DetectDVDdrive_StartService", ex)
            End Try
        End If
    End Sub

    Public Sub StopService()
        If m_ServiceRunning AndAlso Not myDVDDeviceDetector Is Nothing Then
            ' A disable scan from start or a drive arrival ends first, so it can't switch devices
            ' off after the enabling scan below.
            thrDeviceEnabler.Join()
            'enable device (set false for disable, true for enable)
            thrDeviceEnabler = New Threading.Thread(AddressOf DVDDeviceEnable)
            thrDeviceEnabler.Name = "enable"
            thrDeviceEnabler.IsBackground = True
            thrDeviceEnabler.Start()
            RemoveHandler myDVDDeviceDetector.DeviceArrived, AddressOf DVDDeviceDetector_DeviceArrived
            myDVDDeviceDetector.Dispose()
            myDVDDeviceDetector = Nothing
            ' StopService returns only after the enabling scan has finished, so a new start
            ' can't run beside it.
            thrDeviceEnabler.Join()
            thrDeviceEnabler = Nothing
            m_ServiceRunning = False
        End If
    End Sub

    Private Sub DVDDeviceDetector_DeviceArrived(sender As Object, e As DriveDetectorEventArgs)
        ' Any arrival triggers a scan of all matching devices, not only the drive named in
        ' e.Drive.
        RaiseEvent DVDdetected("Drive: " & e.Drive & " detected!")
        'disable device (set false for disable, true for enable)

        thrDeviceEnabler = New Threading.Thread(AddressOf DVDDeviceEnable)
        thrDeviceEnabler.IsBackground = True
        thrDeviceEnabler.Name = "disable"
        thrDeviceEnabler.Start()
    End Sub
    Private Sub DVDDeviceEnable()
        Dim EnableDevice As Boolean
        Dim ClassGuid As String
        Dim DeviceID As String

        ' The thread name is the only input: "disable" turns devices off, any other name turns
        ' them on, so the name must be set before Start.
        If Threading.Thread.CurrentThread.Name = "disable" Then
            EnableDevice = False
        Else
            EnableDevice = True
        End If
        Using searcher As New Management.ManagementObjectSearcher("SELECT * From Win32_PnPEntity"), devices As Management.ManagementObjectCollection = searcher.Get

            For Each device As Management.ManagementObject In devices
                Try
                    DeviceID = CStr(device("DeviceID"))
                    ' A device without a ClassGuid makes ToUpper throw; the Catch below logs and
                    ' skips that device, and the scan goes on.
                    ClassGuid = CStr(device("ClassGuid")).ToUpper
                    ' The comparison is case-sensitive against the upper-cased value, so this literal
                    ' must stay upper case.
                    If ClassGuid = "{4D36E965-E325-11CE-BFC1-08002BE10318}" Then
                        DeviceHelper.SetDeviceEnabled(New Guid(ClassGuid), DeviceID, EnableDevice)
                        If Threading.Thread.CurrentThread.Name = "disable" Then
                            ' This event fires on the worker thread, so a Windows Forms handler must
                            ' marshal to the UI thread before touching controls.
                            RaiseEvent DVDdetected("Drive: " & DeviceID & " disabled!")
                        Else
                            RaiseEvent DVDdetected("Drive: " & DeviceID & " enabled!")
                        End If
                    End If
                Catch ex As Exception
                    Logger.ExLogger("DetectDVDdrive_DVDDeviceEnable", ex)
                End Try
            Next
        End Using

    End Sub

End Class
