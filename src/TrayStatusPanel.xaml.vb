''' <summary>
''' Code-behind class paired with the TrayStatusPanel markup; it adds no code here.
''' </summary>
Public Class TrayStatusPanel

End Class
