Imports System.Windows.Interop
Imports System.Windows.Resources
Imports System.Windows.Markup
Imports System.Windows
Imports System.Windows.Threading
Imports System
Imports System.Security.Cryptography
Imports System.ServiceProcess

''' <summary>
''' Handlers for removable-drive notifications must match this signature.
''' </summary>
Public Delegate Sub DriveDetectorEventHandler(ByVal sender As Object, ByVal e As DriveDetectorEventArgs)
