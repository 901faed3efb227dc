Imports System.Drawing.Drawing2D
Imports System.Drawing.Imaging
Imports System.IO
Namespace Tools
    ''' <summary>
    ''' Every method returns a new image and leaves its source untouched.
    ''' </summary>
    Public NotInheritable Class ImageTools

#Region "Constructors"

        ''' <summary>
        ''' Do not allow instance creation for this static class.
        ''' </summary>
        ''' <remarks></remarks>
        Private Sub New()
            ' Do nothing.
        End Sub

#End Region

#Region "Public Methods"

        ''' <summary>
        ''' This method will create an <see cref="Icon"/> object from a specific image.
        ''' </summary>
        ''' <param name="img">The <see cref="Image"/> object to be converted to an <see cref="Icon"/> object.
        ''' </param>
        ''' <param name="size">The <see cref="Size">size</see> of the icon.<br/>The width and height must be 
        ''' between 4 and 256</param>
        ''' <returns>The converted <see cref="Icon"/> object or Nothing.</returns>
        ''' <remarks>The source code comes from: http://www.codeproject.com/Articles/8170/Tools-for-creating-icons </remarks>
        Public Shared Function CreateIconFromImage(ByVal img As Image, ByVal size As Size) As Icon
            If size.Height < 4 OrElse size.Width < 4 OrElse size.Height > 256 OrElse size.Width > 256 Then
                Throw New ArgumentOutOfRangeException("size", "The size must be between 4 and 256")
            End If

            ' The source is scaled to the requested size and saved as PNG, which is embedded whole
            ' in the icon.
            Using bmp As Bitmap = New Bitmap(img, size)
                ' Mono's Icon cannot read a PNG-compressed icon: it is made from the bitmap's handle there.
                If Type.GetType("Mono.Runtime") IsNot Nothing Then Return Icon.FromHandle(bmp.GetHicon())
                Dim buf() As Byte
                Using ms As MemoryStream = New MemoryStream
                    bmp.Save(ms, ImageFormat.Png)
                    buf = ms.ToArray()
                End Using
                Using ms As MemoryStream = New MemoryStream
                    Dim arrHurInfo() As Byte = { _
                        0, 0, 1, 0, 1, 0, _
                        0, 0, 0, 0, 1, 0, 24, 0, 0, 0, _
                        0, 0, 0, 0, 0, 0 _
                        }
                    ' 256 does not fit in a byte and is stored as 0. The range check keeps every
                    ' other size within a byte.
                    arrHurInfo(6) = CType(If(size.Width = 256, 0, size.Width), Byte)
                    arrHurInfo(7) = CType(If(size.Height = 256, 0, size.Height), Byte)
                    ' The PNG length is written in four bytes, lowest first: 1,000 bytes (&H3E8)
                    ' give &HE8, &H03, 0, 0.
                    arrHurInfo(14) = CType(buf.Length And &HFF, Byte)
                    arrHurInfo(15) = CType((buf.Length >> 8) And &HFF, Byte)
                    arrHurInfo(16) = CType((buf.Length >> 16) And &HFF, Byte)
                    arrHurInfo(17) = CType((buf.Length >> 24) And &HFF, Byte)
                    ' The header length, 22, is also where the PNG data starts, since it is
                    ' written right after the header.
                    arrHurInfo(18) = CType(arrHurInfo.Length, Byte)
                    ms.Write(arrHurInfo, 0, arrHurInfo.Length)
                    ms.Write(buf, 0, buf.Length)
                    ' The stream is rewound so Icon reads from the header.
                    ms.Seek(0, SeekOrigin.Begin)
                    Return New Icon(ms)
                End Using
            End Using
        End Function

        ''' <summary>
        ''' This method create a copy of a specific image by inverting its colors.<br/>This means black will become 
        ''' white and white will become black.
        ''' </summary>
        ''' <param name="value">The source <see cref="Bitmap"/> object</param>
        ''' <returns>The generated <see cref="Bitmap"/> object.</returns>
        ''' <remarks>The source code comes from: http://www.codeproject.com/Articles/15936/Draw-on-Bitmaps-using-LockBits</remarks>
        Public Shared Function ReverseColor(ByVal value As Bitmap) As Bitmap
            If (value Is Nothing) Then
                Return Nothing
            End If
            Dim result As New Bitmap(value.Width, value.Height)
            For i As Integer = 0 To value.Width() - 1
                For j As Integer = 0 To value.Height() - 1
                    Dim pixel As Color = value.GetPixel(i, j)
                    ' Alpha is kept and each channel is mirrored: (200, 10, 20, 30) becomes (200,
                    ' 245, 235, 225).
                    result.SetPixel(i, j, Color.FromArgb(pixel.A, 255 - pixel.R, 255 - pixel.G, 255 - pixel.B))
                Next
            Next
            Return result
        End Function

        ''' <summary>
        ''' This method converts the colors of a specific image to white shade.
        ''' </summary>
        ''' <param name="value">The source <see cref="Bitmap"/> object</param>
        ''' <returns>The generated <see cref="Bitmap"/> object.</returns>
        ''' <remarks></remarks>
        Public Shared Function ConvertToWhiteColor(ByVal value As Bitmap) As Bitmap
            Return ConvertToColor(value, Color.White)
        End Function

        ''' <summary>
        ''' This method converts the colors of a specific image to black shade.
        ''' </summary>
        ''' <param name="value">The source <see cref="Bitmap"/> object</param>
        ''' <returns>The generated <see cref="Bitmap"/> object.</returns>
        ''' <remarks></remarks>
        Public Shared Function ConvertToBlackColor(ByVal value As Bitmap) As Bitmap
            Return ConvertToColor(value, Color.Black)
        End Function

        ''' <summary>
        ''' This method converts the colors of a specific image to a specific color shade.<br/>The methodology used 
        ''' for the conversion depends on whether the image has already been converted or not. In case of a newly 
        ''' loaded image, the color is converted using its grayscale shade to determine the transparency value.
        ''' </summary>
        ''' <param name="value">The source <see cref="Bitmap"/> object</param>
        ''' <param name="toColor">The target <see cref="Color"/>.</param>
        ''' <returns>The generated <see cref="Bitmap"/> object.</returns>
        ''' <remarks></remarks>
        Public Shared Function ConvertToColor(ByVal value As Bitmap, ByVal toColor As Color) As Bitmap
            If (value Is Nothing) Then
                Return Nothing
            End If

            Dim converted As Bitmap = Nothing
            ' An image that already carries its shape in alpha keeps that alpha. Otherwise
            ' brightness decides the alpha.
            If IsConverted(value) Then
                converted = ConvertToColorByAlpha(value, toColor)
            Else
                converted = ConvertToColorByGrayscaleToTransparence(value, toColor)
            End If
            Return converted
        End Function

        Private Shared Function ConvertToColorByAlpha(ByVal value As Bitmap, ByVal toColor As Color) As Bitmap
            Dim result As New Bitmap(value.Width, value.Height)
            For i As Integer = 0 To value.Width() - 1
                For j As Integer = 0 To value.Height() - 1
                    Dim pixel As Color = value.GetPixel(i, j)
                    ' Fully transparent pixels are not written and keep the new bitmap's initial
                    ' value.
                    If (pixel.A > 0) Then
                        result.SetPixel(i, j, Color.FromArgb(pixel.A, toColor))
                    End If
                Next
            Next
            Return result
        End Function
        Private Shared Function ConvertToColorByGrayscaleToTransparence(ByVal value As Bitmap, ByVal toColor As Color) As Bitmap
            Dim result As New Bitmap(value.Width, value.Height)
            For i As Integer = 0 To value.Width() - 1
                For j As Integer = 0 To value.Height() - 1
                    Dim pixel As Color = value.GetPixel(i, j)
                    ' The weights sum to 1, so gray stays within 0 to 255. Light pixels turn
                    ' transparent and dark ones opaque: grey 100 gives alpha 155. The source alpha
                    ' scales it, so a transparent pixel stays transparent.
                    Dim gray As Byte = CByte(pixel.R * 0.3 + pixel.G * 0.59 + pixel.B * 0.11)
                    result.SetPixel(i, j, Color.FromArgb((255 - gray) * pixel.A \ 255, _
                                                    toColor))
                Next
            Next
            Return result
        End Function

        Public Shared Function IsConverted(ByVal value As Bitmap) As Boolean
            If (value Is Nothing) Then
                ' Nothing converts to False for a Boolean result.
                Return Nothing
            End If

            Dim countLow As Double = 0
            Dim countHigh As Double = 0

            For i As Integer = 0 To value.Width - 1
                For j As Integer = 0 To value.Height - 1
                    Dim pixel As Color = value.GetPixel(i, j)

                    ' Alpha up to 5 counts as transparent and above 85 as opaque; values in
                    ' between count for neither.
                    If (pixel.A <= 5) Then
                        countLow += 1
                    ElseIf (pixel.A > 85) Then
                        countHigh += 1
                    End If
                Next
            Next

            ' Counts become percentages of all pixels, so 2,000 transparent pixels out of 10,000
            ' give 20.
            countLow *= 100 / (value.Width * value.Height)
            countHigh *= 100 / (value.Width * value.Height)

            ' The image counts as converted only with at least 15% transparent and 10% opaque
            ' pixels.
            If Not (countLow >= 15 AndAlso countHigh >= 10) Then
                Return False
            End If

            Return True
        End Function


        ''' <summary>
        ''' Loads an image file into a new bitmap of the given size; the file is not kept open.
        ''' </summary>
        Public Shared Function GetBitmapFromFile(ByVal filePath As String, ByVal width As Integer, ByVal height As Integer) As Bitmap
            Using stream As New MemoryStream(File.ReadAllBytes(filePath))
                Using img As Image = Image.FromStream(stream)
                    Return New Bitmap(img, New Size(width, height))
                End Using
            End Using
        End Function

#End Region

    End Class
End Namespace
