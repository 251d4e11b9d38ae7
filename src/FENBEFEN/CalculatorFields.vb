Imports System.Globalization

Namespace FENBEFEN
''' <summary>
''' Reads the numbers typed into the calculator windows (procedures 72, 137, 138, 139 and 144) and
''' shows their results.
''' </summary>
Module CalculatorFields

    ''' <summary>
    ''' True when text is a number written in the user's culture; value receives it.
    ''' </summary>
    Function ReadValue(ByVal text As String, ByRef value As Double) As Boolean
        Return Double.TryParse(text, NumberStyles.Float, CultureInfo.CurrentCulture, value)
    End Function

    ''' <summary>
    ''' Shows value to six significant digits. A value that is not a finite number empties the box.
    ''' </summary>
    Sub ShowValue(ByVal box As TextBox, ByVal value As Double)
        If Double.IsNaN(value) OrElse Double.IsInfinity(value) Then
            box.Text = ""
        Else
            box.Text = value.ToString("G6", CultureInfo.CurrentCulture)
        End If
    End Sub

End Module
End Namespace
