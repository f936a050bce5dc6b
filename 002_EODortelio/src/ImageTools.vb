' Converts images between the forms the program uses: base64 text or raw bytes held as text,
' WinForms Image and Bitmap objects, WPF BitmapImage objects, files and packaged resources.
' HasPNGSignature sorts incoming text. Text that starts with the marker is treated as raw bytes
' stored as text, the form LoadIconAsStringFromFile produces, and everything else is decoded as
' base64. The resource helpers build pack URIs into the application's Resources or Images folders.
' The file helpers read or write whole files, passing images through temporary files where the
' data has to go through disk, as when copying to the clipboard.
Imports System.IO
Imports System.Text


Module ImageTools

#Region "Image functions"
    ''' <summary>
    ''' Base64 output uses only letters, digits, +, / and =, and the first character of this marker
    ''' is none of these. Text from ImageToBase64String therefore never matches, so the two
    ''' encodings are told apart by their opening characters.
    ''' </summary>
    Public Function HasPNGSignature(str As String) As Boolean
        Return str.StartsWith("‰PNG")
    End Function

    Public Function Base64StringToImage(base64 As String) As Image
        Dim ms As MemoryStream

        ' Raw text is turned back into bytes with the same default code page that
        ' LoadIconAsStringFromFile used to produce it. Any other text must be valid base64, or
        ' Convert throws FormatException before any image is built.
        If HasPNGSignature(base64) Then
            ms = New MemoryStream(Encoding.Default.GetBytes(base64))
        Else
            ms = New MemoryStream(Convert.FromBase64String(base64))
        End If
        ms.Position = 0

        Dim img As Bitmap = Nothing
        Try
            ' A GDI+ Bitmap keeps reading from its stream, so the stream is left open when
            ' decoding succeeds. It is closed only when decoding failed with ArgumentException and
            ' Nothing is returned.
            img = New Bitmap(ms)
        Catch ex As System.ArgumentException

        End Try
        If img Is Nothing Then ms.Close()

        Return img
    End Function

    Public Function Base64StringToWPFImage(base64 As String) As System.Windows.Media.Imaging.BitmapImage
        Dim bitmapImage As System.Windows.Media.Imaging.BitmapImage = Nothing
        Dim ms As MemoryStream = Nothing
        Dim bBitmapImageConversionWasSuccessful As Boolean = True

        If HasPNGSignature(base64) Then
            ms = New MemoryStream(Encoding.Default.GetBytes(base64))
            ms.Position = 0
        Else
            ms = New MemoryStream(Convert.FromBase64String(base64))
        End If

        If bBitmapImageConversionWasSuccessful Then
            bitmapImage = New System.Windows.Media.Imaging.BitmapImage()
            bitmapImage.BeginInit()
            bitmapImage.StreamSource = ms
            ' OnLoad makes EndInit read every pixel at once, which is what allows the stream to be
            ' closed below. Freeze then makes the image read-only and usable from other threads.
            bitmapImage.CacheOption = System.Windows.Media.Imaging.BitmapCacheOption.OnLoad
            bitmapImage.EndInit()
            bitmapImage.Freeze()
        End If

        If ms IsNot Nothing Then
            ms.Close()
        End If

        Return bitmapImage
    End Function

    ''' <summary>
    ''' This helper and the resource helpers below build a pack URI from the given name under the
    ''' application's Resources or Images folder, so resourceName is a path relative to that folder.
    ''' </summary>
    Public Function GetResourceBitmapImage(resourceName As String) As System.Windows.Media.Imaging.BitmapImage
        Dim resourceUri As New Uri("pack://application:,,,/Resources/" & resourceName)
        Dim newBitmapImage As New System.Windows.Media.Imaging.BitmapImage(resourceUri)

        Return newBitmapImage
    End Function

    Public Function GetResourceControlsImage(resourceName As String) As System.Windows.Controls.Image
        Dim resourceUri As New Uri("pack://application:,,,/Resources/" & resourceName)
        Dim newImage As New System.Windows.Controls.Image

        newImage.Source = New System.Windows.Media.Imaging.BitmapImage(resourceUri)
        Return newImage
    End Function

    Public Function GetResourceImageAsDrawingImage(resourceName As String) As Image
        Dim resourceUri As New Uri("pack://application:,,,/Resources/" & resourceName)
        Dim newImage As Bitmap
        ' The Bitmap is built over the resource stream and keeps using it, so the stream is not
        ' closed here.
        newImage = New Bitmap(System.Windows.Application.GetResourceStream(resourceUri).Stream)

        Return newImage
    End Function

    Public Function GetResourceImageFromImages(resourceName As String) As System.Windows.Media.Imaging.BitmapImage
        Dim resourceUri As New Uri("pack://application:,,,/Images/" & resourceName)
        Dim newBitmapImage As New System.Windows.Media.Imaging.BitmapImage(resourceUri)

        Return newBitmapImage
    End Function

    Public Function GetResourceImageFromImagesAsDrawingImage(resourceName As String) As Image
        Dim resourceUri As New Uri("pack://application:,,,/Images/" & resourceName)
        Dim newImage As Bitmap
        newImage = New Bitmap(System.Windows.Application.GetResourceStream(resourceUri).Stream)

        Return newImage
    End Function

    Public Function ImageToBase64String(image As Image) As String
        ' Priprava filu (image)
        Dim tempFileName As String = Path.GetTempFileName()
        ' The image passes through a temporary file to get its encoded bytes, which are read back
        ' whole, turned into base64, and the file is then deleted.
        image.Save(tempFileName)
        ' Definicia fileinfa pre zistovanie velkosti filu (file)
        Dim fileInfo As New FileInfo(tempFileName)
        Dim length As Long = fileInfo.Length
        ' Definicia streamu a nacitanie bajtov do bufferu
        Dim fs As New FileStream(tempFileName, FileMode.Open, FileAccess.Read)
        Dim reader As New BinaryReader(fs)
        ' CInt needs the file length to fit in an Integer, and a larger length throws
        ' OverflowException.
        Dim buffer As Byte() = reader.ReadBytes(CInt(length))
        ' Zatvorenie readera a streamu 
        reader.Close()
        fs.Close()
        ' Konverzne namapovanie bajtov streamu do b64 m. 
        Dim base64 As String = Convert.ToBase64String(buffer)
        ' Zmazanie objektu z docasneho adresara
        File.Delete(tempFileName)
        Return base64
    End Function

    Public Function ImageFileToBase64String(fileName As String) As String
        ' Definicia fileinfa pre zistovanie velkosti filu (file)
        Dim fileInfo As New FileInfo(fileName)
        Dim length As Long = fileInfo.Length
        ' Definicia streamu a nacitanie bajtov do bufferu
        Dim fs As New FileStream(fileName, FileMode.Open, FileAccess.Read)
        Dim reader As New BinaryReader(fs)
        Dim buffer As Byte() = reader.ReadBytes(CInt(length))
        ' Zatvorenie readera a streamu 
        reader.Close()
        fs.Close()
        ' Konverzne namapovanie bajtov streamu do b64 m. 
        Dim base64 As String = Convert.ToBase64String(buffer)
        Return base64
    End Function

    Public Sub LoadImageToClipboard(url As String)
        Dim tempFileName As String
        Dim bImg As System.Windows.Media.Imaging.BitmapImage
        Dim fs As FileStream

        tempFileName = Path.GetTempFileName()

        ' A data URL carries the image inline: the text after the first "base64," marker is
        ' decoded and written to the temp file. If the marker is missing, IndexOf returns -1 and
        ' Substring starts at index 6, and that text goes on to FromBase64String.
        If url.StartsWith("data:image") Then
            Dim msData As Byte()
            Dim sPattern As String
            Dim nPos As Integer
            sPattern = "base64,"
            nPos = url.IndexOf(sPattern)
            url = url.Substring(nPos + sPattern.Length)

            msData = Convert.FromBase64String(url)

            Dim savedFile As System.IO.FileStream
            savedFile = System.IO.File.OpenWrite(tempFileName)
            savedFile.Write(msData, 0, msData.Length)
            savedFile.Close()


        Else
            ' Any other address goes to DownloadFile with the same temp path, so both branches
            ' leave the image bytes in one file for the shared loading step below.
            DownloadFile(url, tempFileName)
        End If


        bImg = New System.Windows.Media.Imaging.BitmapImage()
        fs = System.IO.File.OpenRead(tempFileName)
        Try
            bImg.BeginInit()
            bImg.StreamSource = fs
            bImg.EndInit()
            System.Windows.Clipboard.SetImage(bImg)
        Finally
            fs.Close()
            fs.Dispose()

            File.Delete(tempFileName)
        End Try
    End Sub

    Public Function LoadSystemDrawingImageFromFile(fileName As String) As Image
        Dim img As Image
        ' Reading all the bytes first means the Image works from a copy in memory, so the file
        ' stays free to move or delete. The MemoryStream stays with the image and is not disposed.
        img = Image.FromStream(New MemoryStream(File.ReadAllBytes(fileName)))
        Return img
    End Function

    Public Function LoadIconAsStringFromFile(fileName As String) As String
        ' Definicia fileinfa pre zistovanie velkosti filu (file)
        Dim fileInfo As New FileInfo(fileName)
        Dim length As Long = fileInfo.Length
        ' Definicia streamu a nacitanie bajtov do bufferu
        Dim fs As New FileStream(fileName, FileMode.Open, FileAccess.Read)
        Dim reader As New BinaryReader(fs)
        Dim buffer As Byte() = reader.ReadBytes(CInt(length))
        ' Zatvorenie readera a streamu 
        reader.Close()
        fs.Close()
        ' The returned text is the file's bytes decoded with the default code page, not base64.
        ' The PNG branch of the two base64 converters above reverses this with the same encoding.
        Dim base64 As String = System.Text.Encoding.Default.GetString(buffer)
        Return base64
    End Function

    ' Resize the Image
    Public Function ResizeWinFormsImage(ByVal srcImage As Image, ByVal newSize As System.Windows.Size) As Image
        Dim newImage As New System.Drawing.Bitmap(CInt(newSize.Width), CInt(newSize.Height))

        Dim gr As Graphics = Graphics.FromImage(newImage)
        ' The source is first scaled to the full target width. If that makes it too tall, it is
        ' scaled to the full target height instead, so the aspect ratio is kept and one side fills
        ' the box. For a 200x100 source in a 100x100 box, width 100 gives height 50. For a 100x200
        ' source, height 200 exceeds 100, so the height becomes 100 and the width 50.
        Dim newWidth As Integer = CInt(newSize.Width)
        Dim newHeight = CInt((srcImage.Height * newWidth) / srcImage.Width)

        If newHeight > CInt(newSize.Height) Then
            newHeight = CInt(newSize.Height)
            newWidth = CInt((srcImage.Width * newHeight) / srcImage.Height)
        End If
        ' Center the image in the new bitmap
        Dim point As New System.Drawing.Point()
        ' The leftover space is split evenly, so the 200x100 case is drawn at (0, 25). Pixels the
        ' drawing doesn't cover stay transparent, as a new Bitmap starts that way.
        point.X = CInt((CInt(newSize.Width) - newWidth) / 2)
        point.Y = CInt((CInt(newSize.Height) - newHeight) / 2)
        gr.DrawImage(srcImage, point.X, point.Y, newWidth, newHeight)
        gr.Dispose()

        Return newImage
    End Function

    Public Sub SaveIconFromResourcesToFile(iconName As String, fileName As String)
        Dim iconUri As New Uri("pack://application:,,,/Resources/" & iconName)
        Dim iconDecoder As New System.Windows.Media.Imaging.IconBitmapDecoder(iconUri, System.Windows.Media.Imaging.BitmapCreateOptions.PreservePixelFormat, System.Windows.Media.Imaging.BitmapCacheOption.Default)
        ' Only the first frame of the icon file is used, even when the icon holds several sizes.
        Dim iconBmp As System.Windows.Media.Imaging.BitmapSource = iconDecoder.Frames(0)

        ' You can save icon only through some PNG, JPG, GIF, BMP Encoders.
        Dim image As New System.Windows.Controls.Image()
        image.Source = iconBmp
        image.Stretch = System.Windows.Media.Stretch.None

        ' Also you may give some margins
        image.Margin = New System.Windows.Thickness(20)

        Dim width As Integer = 128
        Dim height As Integer = width
        ' Defines the size, in pixels, of a scan line.
        Dim stride As Integer = CInt(width / 8)
        ' An array of color index values, one per pixel.
        Dim pixels As Byte() = New Byte(height * stride) {}
        ' Define color Palette
        Dim paletteColors As New List(Of System.Windows.Media.Color)()
        paletteColors.Add(System.Windows.Media.Colors.Red)
        paletteColors.Add(System.Windows.Media.Colors.Blue)
        paletteColors.Add(System.Windows.Media.Colors.Green)
        Dim myPalette As New System.Windows.Media.Imaging.BitmapPalette(paletteColors)

        ' FileMode.Create replaces any existing file at fileName, and the output is BMP whatever
        ' the file's extension.
        Dim myStream As New FileStream(fileName, FileMode.Create)

        Dim myBmpEncoder As New System.Windows.Media.Imaging.BmpBitmapEncoder()
        ' Frames list need one or more frames
        myBmpEncoder.Frames.Add(CType(iconBmp, System.Windows.Media.Imaging.BitmapFrame))

        ' Save bmp file on disk
        myBmpEncoder.Save(myStream)
        myStream.Close()
    End Sub


    Public Sub SaveIconToFile(favicon As System.Drawing.Image, fileName As String)
        If favicon Is Nothing Then
            ' When no favicon is passed, a built-in icon resource is converted to a bitmap and
            ' saved in its place, so a file is still written.
            favicon = My.Resources._4.ToBitmap()
        End If

        favicon.Save(fileName)
    End Sub

#End Region 'Image functions
End Module
