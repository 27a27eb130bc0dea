Imports System.Runtime.InteropServices
Imports System.Text

''' <summary>
''' Switches one device on or off through SetupAPI, as Device Manager does. A failed call throws
''' a Win32Exception.
''' </summary>
Public Class DeviceHelper
    ''' <summary>
    ''' SetupAPI's DIGCF_PRESENT flag, so the set holds only devices that are plugged in now; a
    ''' device of the class that is not attached is never matched.
    ''' </summary>
    Private Const DIGCF_PRESENT As Integer = 2

    <DllImport("setupapi.dll", SetLastError:=True)>
    Private Shared Function SetupDiGetClassDevs(ByRef classGuid As Guid, enumerator As IntPtr, hwndParent As IntPtr, flags As Integer) As IntPtr
    End Function

    <DllImport("setupapi.dll", SetLastError:=True)>
    Private Shared Function SetupDiEnumDeviceInfo(deviceInfoSet As IntPtr, memberIndex As Integer, ByRef deviceInfoData As DeviceInfoData) As Boolean
    End Function

    <DllImport("setupapi.dll", SetLastError:=True, CharSet:=CharSet.Auto)>
    Private Shared Function SetupDiGetDeviceInstanceId(deviceInfoSet As IntPtr, ByRef deviceInfoData As DeviceInfoData, deviceInstanceId As StringBuilder, deviceInstanceIdSize As Integer, ByRef requiredSize As Integer) As Boolean
    End Function

    <DllImport("setupapi.dll", SetLastError:=True)>
    Private Shared Function SetupDiSetClassInstallParams(deviceInfoSet As IntPtr, ByRef deviceInfoData As DeviceInfoData, ByRef classInstallParams As PropertyChangeParameters, classInstallParamsSize As Integer) As Boolean
    End Function

    <DllImport("setupapi.dll", SetLastError:=True)>
    Private Shared Function SetupDiCallClassInstaller(installFunction As DiFunction, deviceInfoSet As IntPtr, ByRef deviceInfoData As DeviceInfoData) As Boolean
    End Function

    <DllImport("setupapi.dll", SetLastError:=True)>
    Private Shared Function SetupDiDestroyDeviceInfoList(deviceInfoSet As IntPtr) As Boolean
    End Function

    ''' <summary>
    ''' Enables or disables the present device of the class whose instance id is instanceId.
    ''' </summary>
    Public Shared Sub SetDeviceEnabled(classGuid As Guid, instanceId As String, enable As Boolean)
        Dim infoSet As IntPtr = SetupDiGetClassDevs(classGuid, IntPtr.Zero, IntPtr.Zero, DIGCF_PRESENT)
        ' SetupDiGetClassDevs returns INVALID_HANDLE_VALUE (-1) on failure; the parameterless
        ' Win32Exception picks up the error code that SetLastError:=True keeps.
        If infoSet = New IntPtr(-1) Then Throw New ComponentModel.Win32Exception()
        Try
            Dim data As New DeviceInfoData()
            ' SetupAPI checks the cbSize field before it fills the structure, so Size must hold
            ' the marshalled size before the first enumeration call.
            data.Size = Marshal.SizeOf(data)
            Dim index As Integer = 0
            ' Enumeration ends when SetupDiEnumDeviceInfo returns False past the last index, so an
            ' instanceId that matches no present device leaves the sub without an error or any
            ' change.
            While SetupDiEnumDeviceInfo(infoSet, index, data)
                ' 1024 characters per id; the required size comes back into a discarded temporary,
                ' and an id that does not fit makes the call return False and throw.
                Dim id As New StringBuilder(1024)
                If Not SetupDiGetDeviceInstanceId(infoSet, data, id, id.Capacity, 0) Then Throw New ComponentModel.Win32Exception()
                If String.Equals(id.ToString(), instanceId, StringComparison.OrdinalIgnoreCase) Then
                    Dim params As New PropertyChangeParameters()
                    ' Size is that of the class install header: Size and DiFunction.
                    params.Size = 8
                    params.DiFunction = DiFunction.PropertyChange
                    ' Global scope applies the enable or disable to the device as a whole rather
                    ' than to one hardware profile.
                    params.StateChange = If(enable, StateChangeAction.Enable, StateChangeAction.Disable)
                    params.Scope = Scopes.Global
                    ' The header Size stays 8, but the length passed is that of the whole
                    ' structure, so the class installer can read StateChange and Scope.
                    If Not SetupDiSetClassInstallParams(infoSet, data, params, Marshal.SizeOf(params)) Then Throw New ComponentModel.Win32Exception()
                    ' DIF_PROPERTYCHANGE makes the class installer act on the parameters stored
                    ' just before; calling it first would have nothing to apply.
                    If Not SetupDiCallClassInstaller(DiFunction.PropertyChange, infoSet, data) Then Throw New ComponentModel.Win32Exception()
                    Exit While
                End If
                index += 1
            End While
        Finally
            ' Runs on success, on a thrown Win32Exception and when no device matched; a failure of
            ' SetupDiGetClassDevs throws before Try, when there is no list to free.
            SetupDiDestroyDeviceInfoList(infoSet)
        End Try
    End Sub
End Class
