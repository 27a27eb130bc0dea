Imports System.Configuration

''' <summary>
''' The program's settings, kept in the appSettings of its own config file (PASforPC.exe.config
''' beside the program), so every host of this assembly reads and writes the same file. Values are
''' read when the object is made and by ReloadSettings; setting a property saves the file and
''' raises SettingsChanged with the part it belongs to.
''' </summary>
Public Class clsPASset
    ''' <summary>
    ''' Tells SettingsChanged listeners which half of the settings a save touched.
    ''' </summary>
    Public Enum eSettingsEventChanged
        LocalBackupSettings
        RemoteBackupSettings
    End Enum

    Public Event SettingsChanged(SettingsPart As eSettingsEventChanged)
    ''' <summary>
    ''' A snapshot of the file taken at construction, at ReloadSettings and after this object's own
    ''' saves; the getters read only this, so a value saved by another instance is seen here only
    ''' after ReloadSettings.
    ''' </summary>
    Private m_Settings As KeyValueConfigurationCollection

    Public Sub New()
        ReloadSettings()
    End Sub

    Public Sub ReloadSettings()
        ' Opens the file from disk again, replacing the whole snapshot.
        m_Settings = OpenConfig().AppSettings.Settings
    End Sub

    Private Shared Function OpenConfig() As Configuration
        ' OpenExeConfiguration with the assembly's path uses the config file that sits beside that
        ' assembly.
        Return ConfigurationManager.OpenExeConfiguration(GetType(clsPASset).Assembly.Location)
    End Function

    Private Sub SaveSetting(key As String, value As String)
        ' A fresh copy of the file is opened, so the save starts from what is on disk, keeping
        ' values written by other instances.
        Dim config As Configuration = OpenConfig()
        ' The key must already exist in appSettings; the indexer gives Nothing for a missing key,
        ' and setting Value on it throws a NullReferenceException.
        config.AppSettings.Settings(key).Value = value
        config.Save()
        m_Settings = config.AppSettings.Settings
        ' Routed by key prefix: LocalBackupZipPass starts with Local and raises
        ' LocalBackupSettings, while every other key, such as RemoteBackupHostName, raises
        ' RemoteBackupSettings.
        If key.StartsWith("Local") Then
            RaiseEvent SettingsChanged(eSettingsEventChanged.LocalBackupSettings)
        Else
            RaiseEvent SettingsChanged(eSettingsEventChanged.RemoteBackupSettings)
        End If
    End Sub

    Public Property LocalBackup As Boolean
        Get
            ' Boolean values are saved as True or False by ToString, which CBool reads back; an
            ' empty or other text throws InvalidCastException.
            Return CBool(m_Settings("LocalBackup").Value)
        End Get
        Set(value As Boolean)
            SaveSetting("LocalBackup", value.ToString)
        End Set
    End Property

    Public Property LocalBackupType As Integer
        Get
            ' The backup type is saved as digits; text that is not a whole number throws
            ' InvalidCastException on read.
            Return CInt(m_Settings("LocalBackupType").Value)
        End Get
        Set(value As Integer)
            SaveSetting("LocalBackupType", value.ToString)
        End Set
    End Property

    Public Property LocalBackupStartTime As String
        Get
            ' Returned as stored, with no parsing; the format of the start time is left to its
            ' readers.
            Return m_Settings("LocalBackupStartTime").Value
        End Get
        Set(value As String)
            SaveSetting("LocalBackupStartTime", value)
        End Set
    End Property

    Public Property LocalBackupTargetFolder As String
        Get
            Return m_Settings("LocalBackupTargetFolder").Value
        End Get
        Set(value As String)
            SaveSetting("LocalBackupTargetFolder", value)
        End Set
    End Property

    Public Property LocalBackupZipPass As String
        Get
            Return m_Settings("LocalBackupZipPass").Value
        End Get
        Set(value As String)
            SaveSetting("LocalBackupZipPass", value)
        End Set
    End Property

    Public Property RemoteBackup As Boolean
        Get
            ' Read from the same snapshot as the local settings, so it too changes only on reload
            ' or on this object's own save.
            Return CBool(m_Settings("RemoteBackup").Value)
        End Get
        Set(value As Boolean)
            SaveSetting("RemoteBackup", value.ToString)
        End Set
    End Property

    Public Property RemoteBackupType As Integer
        Get
            Return CInt(m_Settings("RemoteBackupType").Value)
        End Get
        Set(value As Integer)
            SaveSetting("RemoteBackupType", value.ToString)
        End Set
    End Property

    Public Property RemoteBackupStartTime As String
        Get
            Return m_Settings("RemoteBackupStartTime").Value
        End Get
        Set(value As String)
            SaveSetting("RemoteBackupStartTime", value)
        End Set
    End Property

    Public Property RemoteBackupHostName As String
        Get
            Return m_Settings("RemoteBackupHostName").Value
        End Get
        Set(value As String)
            SaveSetting("RemoteBackupHostName", value)
        End Set
    End Property

    Public Property RemoteBackupUserName As String
        Get
            Return m_Settings("RemoteBackupUserName").Value
        End Get
        Set(value As String)
            SaveSetting("RemoteBackupUserName", value)
        End Set
    End Property

    Public Property RemoteBackupPassword As String
        Get
            Return m_Settings("RemoteBackupPassword").Value
        End Get
        Set(value As String)
            SaveSetting("RemoteBackupPassword", value)
        End Set
    End Property

    Public Property RemoteBackupPassiveMode As Boolean
        Get
            ' Saved as True or False and read back with CBool, like the other Boolean settings.
            Return CBool(m_Settings("RemoteBackupPassiveMode").Value)
        End Get
        Set(value As Boolean)
            SaveSetting("RemoteBackupPassiveMode", value.ToString)
        End Set
    End Property

    Public Property RemoteBackupRemoteDir As String
        Get
            Return m_Settings("RemoteBackupRemoteDir").Value
        End Get
        Set(value As String)
            SaveSetting("RemoteBackupRemoteDir", value)
        End Set
    End Property

    Public Property RemoteBackupZipPass As String
        Get
            Return m_Settings("RemoteBackupZipPass").Value
        End Get
        Set(value As String)
            SaveSetting("RemoteBackupZipPass", value)
        End Set
    End Property
End Class
