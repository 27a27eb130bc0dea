' Turns a bound pair into a caption: values(0) holds the action kind and values(1) holds its
' argument text. Volume-control arguments are split on semicolons into a control type and one or
' two numbers. Magic-corner arguments, written as capitalized words, become spaced sentence-case
' text. Any other kind returns the argument unchanged.
Imports System.Windows.Data
Imports System.Globalization
Imports System.Text

Public Class ActionDescConverter
    Implements IMultiValueConverter

    Public Function Convert(values() As Object, targetType As Type, parameter As Object, culture As CultureInfo) As Object Implements IMultiValueConverter.Convert
        Dim s As String = CType(values(1), String)
        Select Case CType(values(0), MainAction.eCustomAction)
            Case MainAction.eCustomAction.Block_Volume_Control
                Dim _arg As String() = values(1).Split(";")
                Select Case CType(_arg(0), BlockVolumeControl.eVolumeControlType)
                    Case BlockVolumeControl.eVolumeControlType.Fixed
                        s = "Fixed volume: " & _arg(1)
                    Case BlockVolumeControl.eVolumeControlType.Range
                        s = "Range volume: " & _arg(1) & "-" & _arg(2)
                End Select

            Case MainAction.eCustomAction.Magic_Corner
                Dim _sb As New StringBuilder()
                For Each ch As Char In s.ToCharArray()
                    If Char.IsUpper(ch) Then
                        _sb.Append(" ")
                    End If
                    _sb.Append(ch)
                Next ch
                ' Drops the leading character, which is the space added before an initial capital:
                ' "TopLeft" builds " Top Left", leaving "Top Left".
                _sb.Remove(0, 1)
                s = _sb.ToString()
                s = s.ToLower
                ' Sentence case: "top left" becomes "Top left".
                s = s.Substring(0, 1).ToUpper & s.Substring(1, s.Length - 1)
        End Select
        Return s
    End Function

    Public Function ConvertBack(value As Object, targetType() As Type, parameter As Object, culture As CultureInfo) As Object() Implements IMultiValueConverter.ConvertBack
        Throw New NotImplementedException
    End Function
End Class
