''' <summary>
''' Same scheme as the optical drive class, but it matches USB mass-storage devices by DeviceID
''' prefix.
''' </summary>
Public Class DetectUSBdrive
    Private myUSBDeviceDetector As DriveDetector
    Public Event USBdetected(ByVal status As String)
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
                thrDeviceEnabler = New Threading.Thread(AddressOf USBDeviceEnable)
                thrDeviceEnabler.Name = "disable"
                thrDeviceEnabler.IsBackground = True
                thrDeviceEnabler.Start()
                myUSBDeviceDetector = New DriveDetector
                'call enable on detecting

                AddHandler myUSBDeviceDetector.DeviceArrived, AddressOf USBDeviceDetector_DeviceArrived
                m_ServiceRunning = True
            Catch ex As Exception
                Logger.ExLogger("DetectUSBdrive_StartService", ex)
            End Try
        End If
    End Sub

    Public Sub StopService()
        If m_ServiceRunning AndAlso Not myUSBDeviceDetector Is Nothing Then
            ' A disable scan from start or a drive arrival ends first, so it can't switch devices
            ' off after the enabling scan below.
            thrDeviceEnabler.Join()
            'enable device (set false for disable, true for enable)
            thrDeviceEnabler = New Threading.Thread(AddressOf USBDeviceEnable)
            thrDeviceEnabler.Name = "enable"
            thrDeviceEnabler.IsBackground = True
            thrDeviceEnabler.Start()
            RemoveHandler myUSBDeviceDetector.DeviceArrived, AddressOf USBDeviceDetector_DeviceArrived
            myUSBDeviceDetector.Dispose()
            myUSBDeviceDetector = Nothing
            ' Join makes StopService return only after the enabling scan has finished, before
            ' ServiceRunning turns False.
            thrDeviceEnabler.Join()
            thrDeviceEnabler = Nothing
            m_ServiceRunning = False
        End If
    End Sub

    Private Sub USBDeviceDetector_DeviceArrived(sender As Object, e As DriveDetectorEventArgs)
        RaiseEvent USBdetected("Drive: " & e.Drive & " detected!")
        'disable device (set false for disable, true for enable)
        thrDeviceEnabler = New Threading.Thread(AddressOf USBDeviceEnable)
        thrDeviceEnabler.Name = "disable"
        thrDeviceEnabler.IsBackground = True
        thrDeviceEnabler.Start()
    End Sub
    Private Sub USBDeviceEnable()
        Try
            Dim EnableDevice As Boolean
            Dim ClassGuid As String
            Dim DeviceID As String
            ' Name "disable" switches devices off; any other name, such as "enable", switches them
            ' on.
            If Threading.Thread.CurrentThread.Name = "disable" Then
                EnableDevice = False
            Else
                EnableDevice = True
            End If
            Using searcher As New Management.ManagementObjectSearcher("SELECT * From Win32_PnPEntity"), devices As Management.ManagementObjectCollection = searcher.Get
                For Each device As Management.ManagementObject In devices
                    DeviceID = CStr(device("DeviceID"))
                    ClassGuid = CStr(device("ClassGuid"))
                    ' The prefix test ignores case, and each matching device is passed with its own
                    ' class GUID.
                    If DeviceID.StartsWith("USBSTOR", StringComparison.OrdinalIgnoreCase) Then
                        ' A missing or malformed ClassGuid makes New Guid throw, which ends the whole
                        ' scan rather than skipping one device; the Catch below logs it.
                        DeviceHelper.SetDeviceEnabled(New Guid(ClassGuid), DeviceID, EnableDevice)
                        If Threading.Thread.CurrentThread.Name = "disable" Then
                            ' Raised on the worker thread, so UI handlers must marshal before touching
                            ' controls.
                            RaiseEvent USBdetected("Drive: " & DeviceID & " disabled!")
                        Else
                            RaiseEvent USBdetected("Drive: " & DeviceID & " enabled!")
                        End If
                    End If
                Next
            End Using
        Catch ex As Exception
            Logger.ExLogger("DetectUSBdrive_USBDeviceEnable", ex)
        End Try

    End Sub

End Class
