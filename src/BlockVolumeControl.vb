''' <summary>
''' The volume lock. Its kind is the first field of the action's text, so "0;50" is Fixed and
''' "1;40;80" is Range.
''' </summary>
Public Class BlockVolumeControl
    Public Enum eVolumeControlType
        Fixed
        Range
    End Enum
End Class
