' Holds one-way WPF converters for bindings. The action kind enum becomes either display text or
' an icon resource path, and a Byte or Boolean becomes a Visibility. Each ConvertBack throws, so
' these bindings must not push values back to the source.
Imports System.Windows
Imports System.Windows.Data
Imports System.Globalization

Public Class TextConverter
    Implements IValueConverter

    Public Function Convert(value As Object, targetType As Type, parameter As Object, culture As CultureInfo) As Object Implements IValueConverter.Convert
        Dim s As MainAction.eCustomAction = CType(value, MainAction.eCustomAction)
        ' Enum names use underscores for spaces, so Block_Volume_Control shows as "Block Volume
        ' Control".
        Return s.ToString.Replace("_", " ")
    End Function

    Public Function ConvertBack(value As Object, targetType As Type, parameter As Object, culture As CultureInfo) As Object Implements IValueConverter.ConvertBack
        Throw New NotImplementedException
    End Function
End Class

Public Class ActionType2IconConverter
    Implements IValueConverter

    Public Function Convert(value As Object, targetType As Type, parameter As Object, culture As CultureInfo) As Object Implements IValueConverter.Convert
        ' Builds a relative path from the lowercased enum name, so Magic_Corner gives
        ' "Resources/magic_corner.png" and each kind's icon is looked up under that name.
        Return "Resources/" & CType(value, MainAction.eCustomAction).ToString.ToLower & ".png"
    End Function

    Public Function ConvertBack(value As Object, targetType As Type, parameter As Object, culture As CultureInfo) As Object Implements IValueConverter.ConvertBack
        Throw New NotImplementedException
    End Function
End Class

Public Class InvertVisibilityConverter
    Implements IValueConverter

    Public Function Convert(ByVal value As Object, ByVal targetType As Type, _
                     ByVal parameter As Object, ByVal culture As System.Globalization.CultureInfo) _
                     As Object Implements IValueConverter.Convert

        ' Rejects any target other than Visibility instead of returning a value the binding cannot
        ' use.
        If targetType Is GetType(Visibility) Then
            ' The bound value is converted to a Byte: zero hides the element, while Hidden keeps
            ' its layout space, and any nonzero value shows it.
            If CType(value, Byte) = 0 Then
                Return Visibility.Hidden
            Else
                Return Visibility.Visible
            End If
        Else
            Throw New InvalidOperationException("Converter can only convert to value of type Visibility.")
        End If
    End Function

    Public Function ConvertBack(ByVal value As Object, ByVal targetType As Type, _
                         ByVal parameter As Object, ByVal culture As System.Globalization.CultureInfo) _
                         As Object Implements IValueConverter.ConvertBack

        ' Any two-way binding through this converter fails here when the target value changes.
        Throw New Exception("Invalid call - one way only")
    End Function
End Class

Public Class IsVisible2VisibilityConverter
    Implements IValueConverter

    Public Function Convert(ByVal value As Object, ByVal targetType As Type, _
                     ByVal parameter As Object, ByVal culture As System.Globalization.CultureInfo) _
                     As Object Implements IValueConverter.Convert

        ' True gives Visible and False gives Hidden; the bound value must be a Boolean.
        If CType(value, Boolean) Then
            Return Visibility.Visible
        Else
            ' Hidden rather than Collapsed, so the element still takes up its layout space.
            Return Visibility.Hidden
        End If
    End Function

    Public Function ConvertBack(ByVal value As Object, ByVal targetType As Type, _
                         ByVal parameter As Object, ByVal culture As System.Globalization.CultureInfo) _
                         As Object Implements IValueConverter.ConvertBack

        Throw New Exception("Invalid call - one way only")
    End Function
End Class
