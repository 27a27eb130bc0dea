''' <summary>
''' Event data for a drive arrival; Drive stays empty and both flags False unless the raiser sets
''' them.
''' </summary>
Public Class DriveDetectorEventArgs
    Inherits EventArgs

    ''' <summary>
    ''' Kann gesetzt werden um das erkennen des Laufwerks zu annulieren.
    ''' </summary>
    Public Cancel As Boolean = False

    ''' <summary>
    ''' Enthält den Laufwerksbuchstaben (Inkl Doppelpunkt) des erkannten Laufwerks.
    ''' </summary>
    Public Drive As String = ""

    ''' <summary>
    ''' Wenn auf True gesetzt wird das zu entfernende Device (USB Stick) blockiert.
    ''' </summary>
    Public HookQueryRemove As Boolean = False
End Class
