' Forces queued WPF rendering for an element to happen now, by synchronously invoking a do-nothing
' action on its dispatcher at Render priority.
Imports System.Security.Cryptography
Imports System.Windows
Imports System.Windows.Threading
Imports Microsoft.Win32
Imports System.Windows.Controls
Imports System.ServiceProcess
Imports System.Reflection

Module ExtensionMethods
    Private EmptyDelegate As Action = Sub()
                                      End Sub
    Public Sub Refresh(ByVal uiElement As UIElement)
        ' Invoke blocks until the dispatcher reaches this Render-priority item, so pending
        ' higher-priority work is processed before returning.
        uiElement.Dispatcher.Invoke(DispatcherPriority.Render, EmptyDelegate)
    End Sub
End Module
