' Holds application-wide helpers: a tooltip-opened handler that moves a tooltip above its target
' and puts a margin in its Tag, and a property that builds assembly information on each read.
Imports System, System.Windows, System.Windows.Controls
Imports Microsoft.VisualBasic.ApplicationServices.AssemblyInfo

Public Class Application

    Private Sub ToolTipOpenedHandler(ByVal sender As Object, ByVal e As RoutedEventArgs)
        Dim tt As ToolTip = sender
        ' Y above zero means the target's top edge lies below the tooltip's top edge.
        If tt.PlacementTarget.TranslatePoint(New Point(8, 0), tt).Y > 0 Then
            tt.Placement = Primitives.PlacementMode.Top
        End If
        tt.Tag = New Thickness(20, -1.5, 0, -1.5)
    End Sub

    Friend ReadOnly Property Info As Microsoft.VisualBasic.ApplicationServices.AssemblyInfo
        <DebuggerHidden()>
        Get
            Return New Microsoft.VisualBasic.ApplicationServices.AssemblyInfo(System.Reflection.Assembly.GetExecutingAssembly)
        End Get
    End Property

End Class
