' Turns a bound value into a WPF Visibility. A true value shows the element; a false one collapses
' it, or hides it when the parameter is "Hidden". Values that cannot be read as Boolean yield
' Nothing, and ConvertBack is unsupported.
Imports System.Globalization
Imports System.Windows
Imports System.Windows.Data

<ValueConversion(GetType(Boolean), GetType(Visibility))> _
Public Class BooleanToVisibilityConverter
  Implements IValueConverter
  Public Function Convert(value As Object, targetType As Type, parameter As Object, culture As CultureInfo) As Object Implements IValueConverter.Convert
    Try
      ' Nothing converts to False; numbers are true when nonzero.
      If System.Convert.ToBoolean(value) Then Return Visibility.Visible
      If parameter IsNot Nothing Then
        Return If(parameter.ToString() = "Hidden", Visibility.Hidden, Visibility.Collapsed)
      End If
      Return Visibility.Collapsed
    Catch ex As Exception
      ' A string such as "yes" fails ToBoolean and lands here.
      Return Nothing
    End Try
  End Function
  Public Function ConvertBack(value As Object, targetType As Type, parameter As Object, culture As CultureInfo) As Object Implements IValueConverter.ConvertBack
    Throw New NotSupportedException()
  End Function
End Class
