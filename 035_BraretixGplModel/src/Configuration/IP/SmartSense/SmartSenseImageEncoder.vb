' Produces a size-bounded copy of a bitmap. It scales the source to fit the target box minus the
' padding, can centre the result on a padding-coloured canvas of the full target size, and, when a
' byte limit is set, re-quantizes with fewer colours until the PNG encoding fits. Each shared
' GetEncodedImage overload fills in one default and passes down to the fullest overload. That
' overload builds a short-lived encoder around the caller's bitmap, copies the settings in and
' asks GetPreferredImage for the result. Inside the encoder, GeneratePreferredTargetImage leaves
' its work in m_TargetImage, and the padding step reads and replaces that same field, so the steps
' must run in that order. The original bitmap is disposed by the encoder only when the encoder
' loaded it from a file.
Imports System.IO
Imports System.Drawing
Imports Braretix.Shared.Tools
Imports Braretix.Shared.Imaging

Namespace Configuration.IP.SmartSense

  ''' <summary>
  ''' Scales an image to fit TargetImageSize minus the padding. When padding is used, it centres the
  ''' result on a padding-coloured canvas of the full target size. When MaximumEncodedImageSize is
  ''' positive, it lowers the colour count until the PNG encoding fits that many bytes or one colour
  ''' is left.
  ''' </summary>
  Public Class SmartSenseImageEncoder
    Implements IDisposable

    ''' <summary>
    ''' The default box is 260 by 200 pixels. It serves as the initial TargetImageSize and as the
    ''' size passed to ImageTools.GetBitmapFromFile when loading from a path.
    ''' </summary>
    Public Const DefaultTargetImageSizeWidth As Integer = 260
    Public Const DefaultTargetImageSizeHeight As Integer = 200
    ''' <summary>
    ''' Zero means no byte limit: GeneratePreferredTargetImage treats any value of zero or below as
    ''' a plain scale with full colour depth.
    ''' </summary>
    Public Const DefaultMaximumEncodedImageSize As Integer = 0

    Private m_OriginalImage As Bitmap
    ''' <summary>
    ''' True only when the path constructor loaded the bitmap itself, so Dispose releases a bitmap
    ''' this class created but never one handed in by the caller.
    ''' </summary>
    Private m_CanDisposeOriginalImage As Boolean
    Private m_TargetImageSize As Size = New Size( _
        SmartSenseImageEncoder.DefaultTargetImageSizeWidth, _
        SmartSenseImageEncoder.DefaultTargetImageSizeHeight)
    ''' <summary>
    ''' Pixels reserved on each side; GetScaledImage subtracts twice this value from both target
    ''' dimensions.
    ''' </summary>
    Private m_ImagePadding As Integer
    Private m_ImagePaddingColor As Color = Color.Transparent
    ''' <summary>
    ''' When False, the scale factor is capped at 1, so a source smaller than the box keeps its own
    ''' size.
    ''' </summary>
    Private m_AllowImageToGrow As Boolean
    ''' <summary>
    ''' Working image shared by GeneratePreferredTargetImage, AddExtraPaddingToTargetImage and
    ''' GetPreferredImage; each of them may dispose it and replace it with a new bitmap.
    ''' </summary>
    Private m_TargetImage As Bitmap

    Private m_MaximumEncodedImageSize As Integer = SmartSenseImageEncoder.DefaultMaximumEncodedImageSize

    Public ReadOnly Property OriginalImage As Bitmap
      Get
        Return m_OriginalImage
      End Get
    End Property

    Public Property TargetImageSize As Size
      Get
        Return m_TargetImageSize
      End Get

      Set(ByVal value As Size)
        m_TargetImageSize = value
      End Set
    End Property

    Public Property ImagePadding As Integer
      Get
        Return m_ImagePadding
      End Get

      Set(ByVal value As Integer)
        m_ImagePadding = value
      End Set
    End Property

    Public Property ImagePaddingColor As Color
      Get
        Return m_ImagePaddingColor
      End Get

      Set(ByVal value As Color)
        m_ImagePaddingColor = value
      End Set
    End Property

    Public Property AllowImageToGrow As Boolean
      Get
        Return m_AllowImageToGrow
      End Get

      Set(ByVal value As Boolean)
        m_AllowImageToGrow = value
      End Set
    End Property

    Public Property MaximumEncodedImageSize As Integer
      Get
        Return m_MaximumEncodedImageSize
      End Get

      Set(ByVal value As Integer)
        m_MaximumEncodedImageSize = value
      End Set
    End Property

    Public Sub New(ByVal imageFilePath As String)
      ' An empty or missing path leaves OriginalImage as Nothing, and GetPreferredImage then
      ' returns Nothing instead of throwing.
      If Not String.IsNullOrEmpty(imageFilePath) AndAlso File.Exists(imageFilePath) Then
        m_OriginalImage = ImageTools.GetBitmapFromFile(imageFilePath, SmartSenseImageEncoder.DefaultTargetImageSizeWidth, SmartSenseImageEncoder.DefaultTargetImageSizeHeight)
        m_CanDisposeOriginalImage = True
      End If
    End Sub

    Public Sub New(ByVal image As Bitmap)
      ' The caller keeps ownership of this bitmap; the encoder only reads from it.
      m_OriginalImage = image
      m_CanDisposeOriginalImage = False
    End Sub

    Private Function GetPreferredImage() As Bitmap
      Return GetPreferredImage(False)
    End Function

    Private Function GetPreferredImage(ByVal addExtraPadding As Boolean) As Bitmap
      If OriginalImage Is Nothing Then
        Return Nothing
      End If

      'Take into account potential color alteration
      GeneratePreferredTargetImage(addExtraPadding)

      'Return a snapshot of the best colored image so far,
      'and dispose of the colored image we tested
      Dim result = DirectCast(m_TargetImage.Clone(), Bitmap)
      ' The clone survives this Dispose, so the caller receives an independent bitmap while the
      ' encoder's working copy is released.
      m_TargetImage.Dispose()
      Return result
    End Function

    ''' <summary>
    ''' The colour counts tried are 254, 127, 64, 32, 16, 8, 4, 2, 1, and the 1-colour image is kept
    ''' even when it is still over the byte limit. The halved value is rounded to even rather than
    ''' truncated, so 63.5 becomes 64.
    ''' </summary>
    Private Sub GeneratePreferredTargetImage(ByVal addExtraPadding As Boolean)
      ' Without a limit there is a single scaling pass and no quantization, so the full colour
      ' depth of the scaled image is kept.
      If Me.MaximumEncodedImageSize <= 0 Then
        m_TargetImage = GetScaledImage()

        If addExtraPadding Then
          AddExtraPaddingToTargetImage()
        End If
      Else
        Dim numberOfColors As Integer = 254
        Dim preferredImageGenerated = False

        Do
          Try
            m_TargetImage = GetScaledAndColorReducedImage(numberOfColors)

            If addExtraPadding Then
              AddExtraPaddingToTargetImage()
            End If

            ' Padding is added before this check, so the full padded canvas is what gets measured.
            ' Example: with a 5000-byte limit, if the 254-colour PNG is 7000 bytes and the
            ' 127-colour PNG is 4800 bytes, the loop stops on the second pass.
            If ImageToByteArray(m_TargetImage).Length <= MaximumEncodedImageSize OrElse numberOfColors <= 1 Then
              preferredImageGenerated = True
            Else
              numberOfColors /= 2
            End If
          Finally
            ' On success the image stays in m_TargetImage for GetPreferredImage; each rejected
            ' candidate is disposed before the next, smaller colour count is tried.
            If Not preferredImageGenerated AndAlso m_TargetImage IsNot Nothing Then
              m_TargetImage.Dispose()
            End If
          End Try
        Loop Until preferredImageGenerated
      End If
    End Sub

    Private Sub AddExtraPaddingToTargetImage()
      If m_TargetImage IsNot Nothing Then
        'Create larger bitmap
        Dim largerBitmap = New Bitmap(TargetImageSize.Width, TargetImageSize.Height)

        'Determine the point at which the original image is drawn onto
        'the larger bitmap
        Dim imageWidth As Integer = m_TargetImage.Width
        Dim imageHeight As Integer = m_TargetImage.Height
        ' Centres the image in the box. Example: a 200x150 image in a 260x200 box is drawn at (30,
        ' 25). CInt rounds halves to even, so an odd gap of 5 gives 2.5, which becomes 2.
        Dim xAxis As Integer = CInt((TargetImageSize.Width - imageWidth) / 2)
        Dim yAxis As Integer = CInt((TargetImageSize.Height - imageHeight) / 2)

        'Draw image onto larger bitmap
        Using canvas As System.Drawing.Graphics = System.Drawing.Graphics.FromImage(largerBitmap)
          ' Clearing first fills the margins with the padding colour; the default Transparent
          ' leaves them see-through.
          canvas.Clear(m_ImagePaddingColor)
          canvas.DrawImage(m_TargetImage, New Rectangle(xAxis, yAxis, imageWidth, imageHeight))
        End Using

        'Dispose of m_TargetImage and reassign it the larger bitmap
        m_TargetImage.Dispose()
        m_TargetImage = largerBitmap
      End If
    End Sub

    Private Function GetScaledImage() As Bitmap
      If OriginalImage Is Nothing Then
        Return Nothing
      Else
        ' Example: a 260x200 target with padding 10 gives a 240x180 box. A 480x240 source then has
        ' factors 0.5 and 0.75; the smaller, 0.5, wins, giving 240x120 and keeping the aspect
        ' ratio.
        Dim scaledImageWidth As Integer = TargetImageSize.Width - ImagePadding * 2
        Dim scaledImageHeight As Integer = TargetImageSize.Height - ImagePadding * 2
        Dim factor = Math.Min(CDbl(scaledImageWidth) / CDbl(OriginalImage.Width), CDbl(scaledImageHeight) / CDbl(OriginalImage.Height))

        ' A factor above 1 would enlarge the source, so without AllowImageToGrow a small image
        ' keeps its original size.
        If Not AllowImageToGrow AndAlso factor > 1.0 Then
          factor = 1.0
        End If

        Dim newImageWidth As Integer = CInt(OriginalImage.Width * factor)
        Dim newImageHeight As Integer = CInt(OriginalImage.Height * factor)

        Return New Bitmap(OriginalImage, newImageWidth, newImageHeight)
      End If
    End Function

    ''' <summary>
    ''' Asks for the largest colour count this class accepts.
    ''' </summary>
    Private Function GetScaledAndColorReducedImage() As Bitmap
      Return GetScaledAndColorReducedImage(254)
    End Function

    Private Function GetScaledAndColorReducedImage(ByVal numberOfColors As Integer) As Bitmap
      'The maximum number of colors is 256 because of how the Quantizer class is implemented.
      'However, 255 is the maximum number of possible colors (2^8 = 256, which includes the value 0)
      If numberOfColors > 254 Then
        Throw New ArgumentException("The number of colors must be less than 255.")
      End If

      ' The scaled intermediate is disposed when the Using block ends, including after either
      ' Return.
      Using scaledImage As Bitmap = GetScaledImage()
        If scaledImage IsNot Nothing Then
          'Interesting stuff: If number of color is lower than 256, Drawing.Imaging.ImageFormat.Gif
          'should be used instead, otherwise Drawing.Imaging.ImageFormat.Png will result in
          'a better compressed file.
          Dim svgView = CType(New OctreeQuantizer(numberOfColors, 8), Quantizer)
          Return svgView.Quantize(scaledImage)
        Else
          Return Nothing
        End If
      End Using
    End Function

    Private Function ImageToByteArray(ByVal imageIn As System.Drawing.Image) As Byte()
      Dim result As Byte()

      Using ms As New MemoryStream
        ' Encodes to PNG in memory only to measure the size; GeneratePreferredTargetImage reads
        ' just the length of this array.
        imageIn.Save(ms, System.Drawing.Imaging.ImageFormat.Png)
        result = ms.ToArray()
      End Using

      Return result
    End Function

    Public Sub Dispose() Implements IDisposable.Dispose
      ' A bitmap supplied by the caller is left alone here; only one loaded from a file is
      ' released.
      If m_CanDisposeOriginalImage AndAlso m_OriginalImage IsNot Nothing Then
        m_OriginalImage.Dispose()
      End If

      If m_TargetImage IsNot Nothing Then
        m_TargetImage.Dispose()
      End If
    End Sub

#Region "Encoding"

    Public Shared Function GetEncodedImage(ByVal image As Bitmap, ByVal targetImageSize As Size, ByVal maximumEncodedImageSize As Integer,
                                           ByVal imagePadding As Integer, ByVal imagePaddingColor As Color, ByVal allowImageToGrow As Boolean) As Bitmap
      Dim result As Bitmap

      Using e As SmartSenseImageEncoder = New SmartSenseImageEncoder(image)
        With e
          .TargetImageSize = targetImageSize
          .MaximumEncodedImageSize = maximumEncodedImageSize
          .ImagePadding = imagePadding
          .ImagePaddingColor = imagePaddingColor
          .AllowImageToGrow = allowImageToGrow

          ' Padding is requested only when imagePadding is non-zero, so an unpadded result has the
          ' scaled size rather than the full target size.
          result = e.GetPreferredImage(.ImagePadding <> 0)
        End With
      End Using

      Return result
    End Function

    ''' <summary>
    ''' Each shorter overload fixes one more argument: allowImageToGrow becomes False, then the
    ''' padding colour Transparent, the padding 0, the byte limit 0 (none), and finally the 260x200
    ''' default size.
    ''' </summary>
    Public Shared Function GetEncodedImage(ByVal image As Bitmap, ByVal targetImageSize As Size, ByVal maximumEncodedImageSize As Integer,
                                           ByVal imagePadding As Integer, ByVal imagePaddingColor As Color) As Bitmap
      Return GetEncodedImage(image, targetImageSize, maximumEncodedImageSize, imagePadding, imagePaddingColor, False)
    End Function

    Public Shared Function GetEncodedImage(ByVal image As Bitmap, ByVal targetImageSize As Size, ByVal maximumEncodedImageSize As Integer,
                                           ByVal imagePadding As Integer) As Bitmap
      Return GetEncodedImage(image, targetImageSize, maximumEncodedImageSize, imagePadding, Color.Transparent)
    End Function

    Public Shared Function GetEncodedImage(ByVal image As Bitmap, ByVal targetImageSize As Size, ByVal maximumEncodedImageSize As Integer) As Bitmap
      Return GetEncodedImage(image, targetImageSize, maximumEncodedImageSize, 0)
    End Function

    Public Shared Function GetEncodedImage(ByVal image As Bitmap, ByVal targetImageSize As Size) As Bitmap
      Return GetEncodedImage(image, targetImageSize, 0)
    End Function

    ''' <summary>
    ''' With only a bitmap, the result is scaled to fit 260x200, unpadded, with no byte limit, and
    ''' never enlarged.
    ''' </summary>
    Public Shared Function GetEncodedImage(ByVal image As Bitmap) As Bitmap
      Return GetEncodedImage(image, New Size(SmartSenseImageEncoder.DefaultTargetImageSizeWidth, SmartSenseImageEncoder.DefaultTargetImageSizeHeight))
    End Function

#End Region

  End Class

End Namespace
