' WPF binding converters that turn model values into display values. They cover highlight
' matching, loading drawings from disk, resizing images through a GDI+ round trip, colours for
' material codes, alignment enums mapped by name, upper-casing, font sizes, and style lookup with
' a label prefix. Each class stands alone and shares no state. Every ConvertBack except
' ToUpperConverter's throws, so those converters only work in one-way bindings.
Imports System.Windows
Imports System.Windows.Media
Imports System.Windows.Media.Imaging
''' <summary>
''' Returns True when the bound alternative's ValueText equals the second bound string, which flags
''' that item as highlighted. Missing or unconvertible values give False rather than an error.
''' </summary>
Public Class HighlightedItemMultiConverter
  Implements System.Windows.Data.IMultiValueConverter

  Public Function Convert(values() As Object, targetType As Type, parameter As Object, culture As Globalization.CultureInfo) As Object Implements System.Windows.Data.IMultiValueConverter.Convert
    Dim objAlternative As DBController.clsAlternative
    Dim strItemVal As String
    ' An index or conversion failure lands in the Catch. Examples are fewer than two values, or a
    ' value that is not yet the declared type. The binding then reads False until both values
    ' resolve.
    Try

      'Seems to be random if the first value is processed first, or the second value is processed first - therefore we
      'may call this function once with blank data and a second time full data before it finally comes right.
      objAlternative = values(0)
      strItemVal = values(1)
    Catch
      Return False
    End Try

    If objAlternative Is Nothing OrElse strItemVal Is Nothing Then
      Return False
    Else
      ' For example, ValueText "A" against item "A" gives True, and against "B" gives False.
      Return objAlternative.ValueText = strItemVal
    End If

  End Function

  Public Function ConvertBack(value As Object, targetTypes() As Type, parameter As Object, culture As Globalization.CultureInfo) As Object() Implements System.Windows.Data.IMultiValueConverter.ConvertBack
    Throw New NotImplementedException
  End Function

End Class

''' <summary>
''' Joins the drawings folder and the bound file name with a backslash and loads the image only if
''' that file exists. Otherwise, or if building the path or loading throws, it returns Nothing so
''' the image area stays blank.
''' </summary>
Public Class ImageFilenameConverter
  Implements System.Windows.Data.IValueConverter

  Public Function Convert(value As Object, targetType As Type, parameter As Object, culture As Globalization.CultureInfo) As Object Implements System.Windows.Data.IValueConverter.Convert
    Dim strFilename As String = value
    Dim objImageSource As Windows.Media.ImageSource = Nothing

    Try
      ' A Nothing file name concatenates as empty, so the path is the folder itself. File.Exists
      ' returns False for a directory, so the result is Nothing.
      Dim strPath As String = GetDrawingsLocation() & "\" & strFilename

      objImageSource = If(IO.File.Exists(strPath), (New ImageSourceConverter()).ConvertFromString(strPath), Nothing)
    Catch ex As Exception
      'Drawing wasn't found, that's fine, show a blank
    End Try

    Return objImageSource
  End Function

  Public Function ConvertBack(value As Object, targetType As Type, parameter As Object, culture As Globalization.CultureInfo) As Object Implements System.Windows.Data.IValueConverter.ConvertBack
    Throw New NotImplementedException
  End Function


End Class

''' <summary>
''' Takes an image, a width and a height. It converts the WPF image to a GDI+ image, resizes it with
''' ResizeBitmap, and converts the result back to a WPF BitmapImage. A Nothing image returns
''' Nothing.
''' </summary>
Public Class ImageResizer
  Implements System.Windows.Data.IMultiValueConverter

  Public Function Convert(values() As Object, targetType As Type, parameter As Object, culture As Globalization.CultureInfo) As Object Implements System.Windows.Data.IMultiValueConverter.Convert
    Dim objImageSource As ImageSource = CType(values(0), ImageSource)
    Dim w As Double = CType(values(1), Double)
    ' The implicit Double-to-Integer conversion into Size rounds halves to even. A width of 100.5
    ' becomes 100, and 101.5 becomes 102.
    Dim h As Double = CType(values(2), Double)
    Dim objNewImage As ImageSource = Nothing
    If objImageSource IsNot Nothing Then

      ' Size takes whole pixels, so fractional widths and heights are rounded.
      ' Both GDI+ images are released once the WPF copy is made.
      Using objImageGDI As System.Drawing.Image = ImageWpfToGDI(objImageSource), objResizedImageGDI As System.Drawing.Bitmap = DBController.ccHelper.ResizeBitmap(objImageGDI, New System.Drawing.Size(w, h))

        objNewImage = ImageGDIToWpf(objResizedImageGDI)
      End Using
    End If


    Return objNewImage
  End Function

  Public Function ConvertBack(value As Object, targetTypes() As Type, parameter As Object, culture As Globalization.CultureInfo) As Object() Implements System.Windows.Data.IMultiValueConverter.ConvertBack
    Throw New NotImplementedException
  End Function

  ''' <summary>
  ''' Encodes the image as BMP into a memory stream for GDI+ to read. TryCast means only
  ''' BitmapSource images carry pixels across. The stream is not disposed because Image.FromStream
  ''' needs its stream kept open for the image's lifetime.
  ''' </summary>
  Private Function ImageWpfToGDI(image As ImageSource) As System.Drawing.Image
    Dim bmp As BmpBitmapEncoder = New BmpBitmapEncoder()
    Dim memoryStream As IO.MemoryStream = New IO.MemoryStream()
    bmp.Frames.Add(BitmapFrame.Create(TryCast(image, BitmapSource)))
    bmp.Save(memoryStream)
    memoryStream.Flush()
    ' Rewind so Image.FromStream reads the bitmap from its first byte.
    memoryStream.Position = 0
    Return System.Drawing.Image.FromStream(memoryStream)
  End Function

  ''' <summary>
  ''' OnLoad caching makes EndInit read the whole stream. Because of that, the BitmapImage stays
  ''' usable after the Using block disposes the memory stream.
  ''' </summary>
  Private Function ImageGDIToWpf(bitmap As System.Drawing.Bitmap) As BitmapImage

    Using memory As IO.MemoryStream = New IO.MemoryStream()
      bitmap.Save(memory, System.Drawing.Imaging.ImageFormat.Bmp)
      memory.Position = 0
      Dim bitmapimage As BitmapImage = New BitmapImage()

      bitmapimage.BeginInit()
      bitmapimage.StreamSource = memory
      bitmapimage.CacheOption = BitmapCacheOption.OnLoad
      bitmapimage.EndInit()

      Return bitmapimage
    End Using

  End Function
End Class
''' <summary>
''' Maps single-letter material codes to ARGB colour strings. Any other string, Nothing, or a
''' non-string value gives opaque white "#FFFFFFFF".
''' </summary>
Public Class MaterialColorConverter
  Implements System.Windows.Data.IValueConverter

  Public Function Convert(value As Object, targetType As Type, parameter As Object, culture As Globalization.CultureInfo) As Object Implements System.Windows.Data.IValueConverter.Convert
    Dim Color As String = "#FFFFFFFF"
    Dim str As String = TryCast(value, String)

    If str IsNot Nothing Then
      Select Case str
        Case "P"
          Color = "#FF99CCFF"
        Case "M"
          Color = "#FFFFD800"
        Case "K"
          Color = "#FFFF8A84"
        Case "N"
          Color = "#FF8DC38f"
        Case "S"
          Color = "#FFD7B99C"
        Case "H"
          Color = "#FFCBCBCB"
      End Select
    End If

    Return Color
  End Function

  Public Function ConvertBack(value As Object, targetType As Type, parameter As Object, culture As Globalization.CultureInfo) As Object Implements System.Windows.Data.IValueConverter.ConvertBack
    Throw New NotImplementedException
  End Function

End Class

''' <summary>
''' Converts by enum name. Each Alignment member name must also be a Dock name (Left, Top, Right,
''' Bottom), or Enum.Parse throws ArgumentException.
''' </summary>
Public Class DockAlignmentConverter
  Implements System.Windows.Data.IValueConverter

  Public Function Convert(value As Object, targetType As Type, parameter As Object, culture As Globalization.CultureInfo) As Object Implements System.Windows.Data.IValueConverter.Convert
    Dim objAlignment = DirectCast(value, Alignment)
    Return [Enum].Parse(GetType(Controls.Dock), objAlignment.ToString)
  End Function

  Public Function ConvertBack(value As Object, targetType As Type, parameter As Object, culture As Globalization.CultureInfo) As Object Implements System.Windows.Data.IValueConverter.ConvertBack
    Throw New NotImplementedException
  End Function

End Class

''' <summary>
''' Converts by enum name, the same as DockAlignmentConverter. An Alignment name must match a
''' HorizontalAlignment name (Left, Center, Right, Stretch), or Enum.Parse throws.
''' </summary>
Public Class HorizontalAlignmentConverter
  Implements System.Windows.Data.IValueConverter

  Public Function Convert(value As Object, targetType As Type, parameter As Object, culture As Globalization.CultureInfo) As Object Implements System.Windows.Data.IValueConverter.Convert
    Dim objAlignment = DirectCast(value, Alignment)
    Return [Enum].Parse(GetType(HorizontalAlignment), objAlignment.ToString)
  End Function

  Public Function ConvertBack(value As Object, targetType As Type, parameter As Object, culture As Globalization.CultureInfo) As Object Implements System.Windows.Data.IValueConverter.ConvertBack
    Throw New NotImplementedException
  End Function

End Class


''' <summary>
''' Upper-cases strings using the binding culture and passes other values through unchanged.
''' ConvertBack returns the target value unchanged.
''' </summary>
Public Class ToUpperConverter
  Implements System.Windows.Data.IValueConverter

  Public Function Convert(value As Object, targetType As Type, parameter As Object, culture As Globalization.CultureInfo) As Object Implements System.Windows.Data.IValueConverter.Convert
    Dim strValue As String = TryCast(value, String)
    If strValue IsNot Nothing Then
      Return strValue.ToUpper(culture)
    End If
    Return value
  End Function

  Public Function ConvertBack(value As Object, targetType As Type, parameter As Object, culture As Globalization.CultureInfo) As Object Implements System.Windows.Data.IValueConverter.ConvertBack
    Return value
  End Function

End Class
''' <summary>
''' Uses WPF's own FontSizeConverter, so unit strings are accepted and converted to
''' device-independent pixels. For example, "12pt" becomes 16 because one point is 96/72 pixels.
''' </summary>
Public Class FontSizeConverter
  Implements System.Windows.Data.IValueConverter

  Public Function Convert(value As Object, targetType As Type, parameter As Object, culture As Globalization.CultureInfo) As Object Implements System.Windows.Data.IValueConverter.Convert
    Dim strinput As String = DirectCast(value, String)
    Dim fcon As New System.Windows.FontSizeConverter
    Return DirectCast(fcon.ConvertFrom(strinput), Double)
  End Function

  Public Function ConvertBack(value As Object, targetType As Type, parameter As Object, culture As Globalization.CultureInfo) As Object Implements System.Windows.Data.IValueConverter.ConvertBack
    Throw New NotImplementedException
  End Function

End Class

''' <summary>
''' The first value is the element used for resource lookup, and the optional second value is the
''' private label. The converter tries the key label-name plus parameter first, then falls back to
''' the parameter alone. For label L and parameter "Header" it tries "LHeader", then "Header".
''' </summary>
Class StyleConverter
  Implements System.Windows.Data.IMultiValueConverter

  Public Function Convert(values() As Object, targetType As Type, parameter As Object, culture As Globalization.CultureInfo) As Object Implements System.Windows.Data.IMultiValueConverter.Convert
    Dim doFirstElement = TryCast(values(0), FrameworkElement)
    Dim strPrefix As String = ""
    If values.Count > 1 Then
      If values(1) IsNot Nothing Then
        Dim label As DBController.clsEnums.enmPrivateLabel = values(1)
        ' The All label adds no prefix, so both lookups use the same key.
        If Not label = DBController.clsEnums.enmPrivateLabel.All Then
          strPrefix = label.ToString
        End If
      End If
    End If

    Dim strLookupName As String = ""
    If parameter IsNot Nothing Then strLookupName = parameter

    Dim objStyle As Style

    ' TryFindResource searches up the element tree and then application resources, and returns
    ' Nothing when the key is absent.
    objStyle = doFirstElement.TryFindResource(strPrefix & strLookupName)

    If objStyle Is Nothing Then
      objStyle = doFirstElement.TryFindResource(strLookupName)
    End If

    Return objStyle
  End Function

  Public Function ConvertBack(value As Object, targetTypes() As Type, parameter As Object, culture As Globalization.CultureInfo) As Object() Implements System.Windows.Data.IMultiValueConverter.ConvertBack
    Throw New NotImplementedException
  End Function
End Class
