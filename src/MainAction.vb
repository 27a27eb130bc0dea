' Builds the fixed catalogue of actions a user can choose from, meant for data binding.
' MainActions is an observable collection that fills itself in its constructor with one MainAction
' per listed action, each pairing an upper-case title, a two-line description and an eCustomAction
' value. MainAction stores those values plus a check flag. Only a change to the check flag is
' announced through PropertyChanged, so bound views follow ticking and unticking but not edits to
' the other properties.
Imports System.Collections.ObjectModel

''' <summary>
''' holds all action types sorted accordingly
''' </summary>
Public Class MainActions
    Inherits ObservableCollection(Of MainAction)
    ''' <summary>
    ''' The order of the Add calls is the order the entries appear in the collection and in any list
    ''' bound to it. Adding or moving an entry here changes that order.
    ''' </summary>
    Public Sub New()
        MyBase.New()
        ' vbCrLf splits each description into two display lines: a short statement, then what
        ' happens when the action is in force.
        Me.Add(New MainAction("BLOCK APPLICATION", "blocks selected application from starting." & vbCrLf & "when started, it will be shut-down immidiatelly.", MainAction.eCustomAction.Block_Application))
        Me.Add(New MainAction("PROTECT APPLICATION", "protect selected application from closing." & vbCrLf & "when closed, it will start immidiatelly.", MainAction.eCustomAction.Protect_Application))
        Me.Add(New MainAction("BACKUP LOCAL", "backup folder with all its content locally." & vbCrLf & "folder is packed and optionaly protected.", MainAction.eCustomAction.Backup_Local))
        Me.Add(New MainAction("BACKUP REMOTE", "backup folder with all its content remotely." & vbCrLf & "it's packed and uploaded to ftp server.", MainAction.eCustomAction.Backup_Remote))
        Me.Add(New MainAction("BLOCK WEBSITE", "block any website: google/facebook/any other." & vbCrLf & "if opened in any browser, will be blocked.", MainAction.eCustomAction.Block_Website))
        Me.Add(New MainAction("PROTECT FOLDER", "protect folder structure." & vbCrLf & "adding/renaming files/folders will be disabled.", MainAction.eCustomAction.Protect_Folder))
        Me.Add(New MainAction("HIDE FOLDER", "hides folder from viewing its content." & vbCrLf & "even andvenced users will hardly find/open it.", MainAction.eCustomAction.Hide_Folder))
        Me.Add(New MainAction("DISABLE USB DRIVES", "detect and disable any external drive." & vbCrLf & "if connected, USB drive will not be operational.", MainAction.eCustomAction.Disable_USB_Drives))
        Me.Add(New MainAction("DISABLE CD/DVD DRIVES", "disable all optical drives." & vbCrLf & "all your optical drives will not be operational.", MainAction.eCustomAction.Disable_Optical_Drives))
        Me.Add(New MainAction("DISABLE NETWORKS", "block all internet/lan traffic." & vbCrLf & "all your network connections will be disabled.", MainAction.eCustomAction.Disable_Networks))
        Me.Add(New MainAction("BLOCK VOLUME CONTROL", "blocks your volume selector." & vbCrLf & "set fixed or range for your master volume value.", MainAction.eCustomAction.Block_Volume_Control))
        Me.Add(New MainAction("BLOCK SERVICE", "blocks selected service from starting." & vbCrLf & "when started, it will be stopped immidiatelly.", MainAction.eCustomAction.Block_Service))
        Me.Add(New MainAction("PROTECT SERVICE", "protect selected service from stopping." & vbCrLf & "when stopped, it will start immidiatelly.", MainAction.eCustomAction.Protect_Service))
    End Sub
End Class

Public Class MainAction
    Implements ComponentModel.INotifyPropertyChanged

#Region "ENUMS"
    ''' <summary>
    ''' With no explicit values, members are numbered from 0 in declaration order. For example,
    ''' Block_Application is 0, Protect_Service is 12 and Magic_Corner is 13. Reordering the members
    ''' therefore changes any stored numeric value. Magic_Corner is the only member with no entry
    ''' added in MainActions.
    ''' </summary>
    Enum eCustomAction
        Block_Application
        Protect_Application
        Backup_Local
        Backup_Remote
        Block_Website
        Protect_Folder
        Hide_Folder
        Disable_USB_Drives
        Disable_Optical_Drives
        Disable_Networks
        Block_Volume_Control
        Block_Service
        Protect_Service
        Magic_Corner
    End Enum
#End Region

#Region "VARIABLES"
    Private _title, _desc As String
    Private _customAction As eCustomAction
    ''' <summary>
    ''' This starts as False, so every entry created by MainActions begins unchecked.
    ''' </summary>
    Private _isChecked As Boolean
#End Region

    ''' <summary>
    ''' Assigns the fields directly rather than through the properties, so construction raises no
    ''' PropertyChanged events.
    ''' </summary>
    Public Sub New(title As String, desc As String, custom_action As eCustomAction)
        _title = title
        _desc = desc
        _customAction = custom_action
    End Sub

#Region "PROPERTIES"
    ''' <summary>
    ''' Title, Description and CustomAction setters store the value without raising PropertyChanged,
    ''' so a bound view keeps showing the old value after a change.
    ''' </summary>
    Public Property Title As String
        Get
            Return _title
        End Get
        Set(value As String)
            _title = value
        End Set
    End Property
    Public Property Description As String
        Get
            Return _desc
        End Get
        Set(value As String)
            _desc = value
        End Set
    End Property
    Public Property CustomAction As eCustomAction
        Get
            Return _customAction
        End Get
        Set(value As eCustomAction)
            _customAction = value
        End Set
    End Property
    Public Property IsChecked As Boolean
        Get
            Return _isChecked
        End Get
        Set(value As Boolean)
            _isChecked = value
            ' Raised on every assignment, even when the new value equals the old one. "IsChecked"
            ' must match the property name for bindings to refresh.
            OnPropertyChanged("IsChecked")
        End Set
    End Property
#End Region

    Public Event PropertyChanged As ComponentModel.PropertyChangedEventHandler Implements ComponentModel.INotifyPropertyChanged.PropertyChanged

    ''' <summary>
    ''' get notified when any Property value is changed
    ''' </summary>
    ''' <param name="propName">call name of changed propery</param>
    Protected Sub OnPropertyChanged(propName As String)
        ' RaiseEvent does nothing when no handler is attached, so calling this before any binding
        ' exists is harmless.
        RaiseEvent PropertyChanged(Me, New ComponentModel.PropertyChangedEventArgs(propName))
    End Sub
End Class
