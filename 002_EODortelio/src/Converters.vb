' Provides one-way WPF binding converters that turn source values into display text, lengths,
' adjusted widths, enabled flags, brushes and file-type icons. Each Convert works only on its own
' input and shares no state with the others. None converts back: ConvertBack either throws
' NotImplementedException or returns Nothing. FileNameConverter, StateEnableConverter and
' StateColorConverter call value.ToString without a null check, so they expect a non-null source
' value.
Imports System.IO
Imports System.Windows.Data
Imports System.Drawing
Imports System.Windows.Media
Imports System.Windows.Media.Imaging
Imports System.Windows

Public Class AsterikConverter
    Implements IValueConverter

    Public Function Convert(value As Object, targetType As Type, parameter As Object, culture As System.Globalization.CultureInfo) As Object Implements IValueConverter.Convert
        ' The value is turned into a String for the emptiness check, so a Boolean True becomes
        ' "True"; the lower-cased comparison makes "True" and "TRUE" alike yield an asterisk, and
        ' anything else yields an empty string.
        If Not String.IsNullOrEmpty(value) Then
            If value.ToString.ToLower = "true" Then
                Return "*"
            End If
        End If

        Return String.Empty
    End Function

    Public Function ConvertBack(value As Object, targetType As Type, parameter As Object, culture As System.Globalization.CultureInfo) As Object Implements IValueConverter.ConvertBack
        Throw New NotImplementedException()
    End Function
End Class

Public Class EmptyTabConverter
    Implements IValueConverter

    Public Function Convert(value As Object, targetType As Type, parameter As Object, culture As System.Globalization.CultureInfo) As Object Implements IValueConverter.Convert
        ' Or evaluates both sides; a null, empty or about:blank value is shown as New Tab, and any
        ' other value is returned unchanged.
        If String.IsNullOrEmpty(value) Or value = "about:blank" Then
            Return "New Tab"
        End If

        Return value
    End Function

    Public Function ConvertBack(value As Object, targetType As Type, parameter As Object, culture As System.Globalization.CultureInfo) As Object Implements IValueConverter.ConvertBack
        Throw New NotImplementedException()
    End Function
End Class

Public Class TextLengthConverter
    Implements IValueConverter

    Public Function Convert(value As Object, targetType As Type, parameter As Object, culture As System.Globalization.CultureInfo) As Object Implements IValueConverter.Convert
        If value IsNot Nothing Then
            ' DirectCast requires an actual String, so a non-string value throws
            ' InvalidCastException; e.g. "abc" gives 3, while a null value passes through as
            ' Nothing.
            Dim strToConvert As String = DirectCast(value, String)
            Return strToConvert.Length
        End If

        Return value
    End Function

    Public Function ConvertBack(value As Object, targetType As Type, parameter As Object, culture As System.Globalization.CultureInfo) As Object Implements IValueConverter.ConvertBack
        Throw New NotImplementedException()
    End Function
End Class

Public Class WidthConverter
    Implements IValueConverter

    Public Function Convert(value As Object, targetType As Type, parameter As Object, culture As System.Globalization.CultureInfo) As Object Implements IValueConverter.Convert
        If value IsNot Nothing Then
            ' Late-bound subtraction keeps the source's numeric type, widened as needed, so a
            ' Double of 200 becomes 195.0; a null value passes through unchanged.
            Return value - 5
        End If

        Return value
    End Function

    Public Function ConvertBack(value As Object, targetType As Type, parameter As Object, culture As System.Globalization.CultureInfo) As Object Implements IValueConverter.ConvertBack
        Throw New NotImplementedException()
    End Function
End Class

Public Class ImageConverter
    Implements IValueConverter

    ''' <summary>
    ''' Produces a WPF image from a file path by asking the shell for the icon associated with that
    ''' file.
    ''' </summary>
    Public Function Convert(value As Object, targetType As Type, parameter As Object, culture As System.Globalization.CultureInfo) As Object Implements IValueConverter.Convert '' converts value to be fed to binded control i.e TO UI 
        ' A null or empty path gives no image.
        If value IsNot Nothing AndAlso value.ToString.Length > 0 Then

            Dim sFileName As String = CType(value, String)

            ' When the file does not exist, an empty sibling placeholder with the same extension
            ' is used so ExtractAssociatedIcon can still return that file type's icon; e.g.
            ' C:\dl\a.pdf becomes C:\dl\\tmp_a.pdf, since backslashes in a Visual Basic string are
            ' literal.
            If File.Exists(CType(value, String)) = False Then
                sFileName = String.Format("{0}\\{1}_{2}", Path.GetDirectoryName(value), "tmp", Path.GetFileName(value))
                ' Dispose closes the handle returned by File.Create at once, leaving an empty file
                ' for the icon lookup; an existing placeholder is reused as is.
                If File.Exists(sFileName) = False Then System.IO.File.Create(sFileName).Dispose()
            End If

            Dim oIcon As Icon = Icon.ExtractAssociatedIcon(sFileName)
            Dim bitDrawing As Bitmap = oIcon.ToBitmap
            Dim ms As New MemoryStream

            ' Once the PNG bytes are in the MemoryStream, the GDI+ bitmap and icon can be
            ' released; the stream itself is left open for BitmapFrame.
            bitDrawing.Save(ms, System.Drawing.Imaging.ImageFormat.Png)
            bitDrawing.Dispose()
            oIcon.Dispose()

            Return BitmapFrame.Create(ms)
        End If

        Return Nothing
    End Function

    Public Function ConvertBack(value As Object, targetType As Type, parameter As Object, culture As System.Globalization.CultureInfo) As Object Implements IValueConverter.ConvertBack '' converts the value coming from binded controls check for from UI to update source
        Return Nothing
    End Function

End Class

Public Class FileNameConverter
    Implements IValueConverter

    Public Function Convert(value As Object, targetType As Type, parameter As Object, culture As System.Globalization.CultureInfo) As Object Implements IValueConverter.Convert '' converts value to be fed to binded control i.e TO UI 
        ' Returns only the last path segment, e.g. C:\dl\a.pdf gives a.pdf; an empty string gives
        ' Nothing, and a null value throws on ToString.
        If value.ToString.Length > 0 Then
            Return Path.GetFileName(value.ToString())
        End If

        Return Nothing
    End Function

    Public Function ConvertBack(value As Object, targetType As Type, parameter As Object, culture As System.Globalization.CultureInfo) As Object Implements IValueConverter.ConvertBack '' converts the value coming from binded controls check for from UI to update source
        Return Nothing
    End Function

End Class

Public Class StateEnableConverter
    Implements IValueConverter

    Public Function Convert(value As Object, targetType As Type, parameter As Object, culture As System.Globalization.CultureInfo) As Object Implements IValueConverter.Convert '' converts value to be fed to binded control i.e TO UI 
        Dim bEnable As Boolean = True

        ' The match on the state text is exact and case-sensitive: only Canceled disables the
        ' bound control, and every other state leaves it enabled.
        If value.ToString = "Canceled" Then
            bEnable = False
        ElseIf value.ToString = "Paused" Then
        End If

        Return bEnable
    End Function

    Public Function ConvertBack(value As Object, targetType As Type, parameter As Object, culture As System.Globalization.CultureInfo) As Object Implements IValueConverter.ConvertBack '' converts the value coming from binded controls check for from UI to update source
        Return Nothing
    End Function

End Class

Public Class StateColorConverter
    Implements IValueConverter

    Public Function Convert(value As Object, targetType As Type, parameter As Object, culture As System.Globalization.CultureInfo) As Object Implements IValueConverter.Convert '' converts value to be fed to binded control i.e TO UI 
        ' Light green is the result for any state other than Canceled (red) or Paused (yellow),
        ' and the comparison is case-sensitive.
        Dim oBrush As System.Windows.Media.Brush = System.Windows.Media.Brushes.LightGreen

        If value.ToString = "Canceled" Then
            oBrush = System.Windows.Media.Brushes.Red
        ElseIf value.ToString = "Paused" Then
            oBrush = System.Windows.Media.Brushes.Yellow
        End If

        Return oBrush
    End Function

    Public Function ConvertBack(value As Object, targetType As Type, parameter As Object, culture As System.Globalization.CultureInfo) As Object Implements IValueConverter.ConvertBack '' converts the value coming from binded controls check for from UI to update source
        Return Nothing
    End Function

End Class
