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

''' <summary>
''' Watches for new volumes through a hidden window that receives WM_DEVICECHANGE, and raises
''' DeviceArrived with the drive letter, e.g. "E:".
''' </summary>
Public Class DriveDetector
    Implements IDisposable

    Private Const WM_DEVICECHANGE As Integer = &H219
    Private Const DBT_DEVICEARRIVAL As Integer = &H8000
    Private Const DBT_DEVTYP_VOLUME As Integer = 2

    Public Event DeviceArrived As DriveDetectorEventHandler
    Private m_Window As HwndSource

    Public Sub New()
        ' A top-level window that is never shown; only top-level windows get the volume broadcast.
        m_Window = New HwndSource(New HwndSourceParameters("DriveDetector") With {.WindowStyle = 0})
        m_Window.AddHook(AddressOf WndProc)
    End Sub

    Private Function WndProc(hwnd As IntPtr, msg As Integer, wParam As IntPtr, lParam As IntPtr, ByRef handled As Boolean) As IntPtr
        ' DEV_BROADCAST_VOLUME: size, device type, reserved, unit mask (bit 0 is A:), flags.
        If msg = WM_DEVICECHANGE AndAlso wParam.ToInt32() = DBT_DEVICEARRIVAL AndAlso
           Runtime.InteropServices.Marshal.ReadInt32(lParam, 4) = DBT_DEVTYP_VOLUME Then
            Dim unitMask As Integer = Runtime.InteropServices.Marshal.ReadInt32(lParam, 12)
            For i As Integer = 0 To 25
                If (unitMask And (1 << i)) <> 0 Then
                    Dim e As New DriveDetectorEventArgs()
                    e.Drive = Chr(Asc("A"c) + i) & ":"
                    RaiseEvent DeviceArrived(Me, e)
                    Exit For
                End If
            Next
        End If
        Return IntPtr.Zero
    End Function

    Public Sub Dispose() Implements IDisposable.Dispose
        If m_Window IsNot Nothing Then
            m_Window.RemoveHook(AddressOf WndProc)
            m_Window.Dispose()
            m_Window = Nothing
        End If
    End Sub
End Class
