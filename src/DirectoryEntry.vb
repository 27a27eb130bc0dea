''' <summary>
''' Holds one entry of a listing (a directory, file or drive) as a name, full path, extension, image
''' path and kind, set together through the constructor and changeable afterwards through plain
''' properties that do no checks.
''' </summary>
Public Class DirectoryEntry
    ''' <summary>
    ''' The fullname argument becomes Fullpath, and every value is stored as passed, so Nothing or
    ''' empty strings stay as they are.
    ''' </summary>
    Public Sub New(ByVal name As String, ByVal fullname As String, ByVal ext As String, ByVal imagepath As String, ByVal type As EntryType)
        _name = name
        _fullpath = fullname
        _ext = ext
        _imagepath = imagepath
        _type = type
    End Sub

    ''' <summary>
    ''' Each entry is exactly one of these three kinds.
    ''' </summary>
    Public Enum EntryType
        Dir
        File
        Drive
    End Enum

    Private _name As String
    Public Property Name As String
        Get
            Return _name
        End Get
        Set(value As String)
            _name = value
        End Set
    End Property

    Private _ext As String
    Public Property Ext As String
        Get
            Return _ext
        End Get
        Set(value As String)
            _ext = value
        End Set
    End Property

    Private _imagepath As String
    Public Property Imagepath As String
        Get
            Return _imagepath
        End Get
        Set(value As String)
            _imagepath = value
        End Set
    End Property

    Private _type As EntryType
    Public Property Type As EntryType
        Get
            Return _type
        End Get
        Set(value As EntryType)
            _type = value
        End Set
    End Property

    Private _fullpath As String
    Public Property Fullpath As String
        Get
            Return _fullpath
        End Get
        Set(value As String)
            _fullpath = value
        End Set
    End Property


End Class
