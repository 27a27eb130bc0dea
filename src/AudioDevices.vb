Imports System.Runtime.InteropServices
''' <summary>
''' Bit values, so the scopes can be combined into one mask.
''' </summary>
<Flags()>
Friend Enum Scopes
    [Global] = 1
    ConfigSpecific = 2
    ConfigGeneral = 4
End Enum

''' <summary>
''' The string identifies how the audio unit is normally used.
''' </summary>
Public Enum AudioFlow
    RenderAudio
    CaptureAudio
    RenderAndCaptureAudio
    ''' <summary>
    ''' Count of the values above, not a usable flow direction.
    ''' </summary>
    EDataFlow_enum_count
End Enum

''' <summary>
''' The string identifies the role that the system has assigned to an audio endpoint device.
''' </summary>
Public Enum DeviceRole
    Console
    Multimedia
    Communications
    ERole_enum_count
End Enum

<Flags()>
Public Enum IMMDeviceStatesFlags
    DEVICE_STATE_ACTIVE = &H1
    DEVICE_STATE_DISABLED = &H2
    DEVICE_STATE_NOTPRESENT = &H4
    DEVICE_STATE_UNPLUGGED = &H8
End Enum

''' <summary>
''' Sequential layout keeps the declared field order when marshalled, so reordering or retyping
''' fields misreads native memory.
''' </summary>
<StructLayoutAttribute(LayoutKind.Sequential)> Structure DeviceInfoData
    Dim Size As Int32
    Dim ClassGuid As Guid
    Dim DevInst As Int32
    Dim Reserved As IntPtr
End Structure

<StructLayoutAttribute(LayoutKind.Sequential)> Structure PropertyChangeParameters
    Dim Size As Int32
    Dim DiFunction As DiFunction
    Dim StateChange As StateChangeAction
    Dim Scope As Scopes
    Dim HwProfile As Int32
End Structure

''' <summary>
''' SetupAPI install function codes (DIF_*) passed in the class install header.
''' </summary>
Friend Enum DiFunction
    PropertyChange = &H12
End Enum

''' <summary>
''' SetupAPI state changes (DICS_*) for a property change request.
''' </summary>
Friend Enum StateChangeAction
    Enable = 1
    Disable = 2
End Enum
<Flags()>
Public Enum EndPointHardwareSupportFlags
    SupportsVolume = 1
    SupportsMute = 2
    SupportsMeter = 4
End Enum
