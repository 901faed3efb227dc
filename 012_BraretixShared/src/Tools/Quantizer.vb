Imports System.Drawing
Imports System.Drawing.Imaging
Imports System.Runtime.InteropServices

Namespace Tools

  ''' <summary>
  ''' Base of the colour quantizers: reads every pixel of an image (once more before writing when the
  ''' quantizer is not single-pass) and writes an 8 bpp indexed copy of it.
  ''' </summary>
  Public MustInherit Class Quantizer

    Private m_SinglePass As Boolean

    Protected Sub New(ByVal singlePass As Boolean)
      m_SinglePass = singlePass
    End Sub

    ''' <summary>
    ''' Returns an 8 bpp indexed bitmap of the source, with the palette the quantizer builds.
    ''' </summary>
    Public Function Quantize(ByVal source As Image) As Bitmap
      Dim width As Integer = source.Width
      Dim height As Integer = source.Height
      Dim bounds As New Rectangle(0, 0, width, height)
      Dim pixels(width * height - 1) As Integer

      Using copy As New Bitmap(width, height, PixelFormat.Format32bppArgb)
        Using g As Graphics = Graphics.FromImage(copy)
          g.PageUnit = GraphicsUnit.Pixel
          g.DrawImage(source, bounds)
        End Using
        Dim data As BitmapData = copy.LockBits(bounds, ImageLockMode.ReadOnly, PixelFormat.Format32bppArgb)
        For y As Integer = 0 To height - 1
          Marshal.Copy(IntPtr.Add(data.Scan0, y * data.Stride), pixels, y * width, width)
        Next
        copy.UnlockBits(data)
      End Using

      If Not m_SinglePass Then
        For Each pixel As Integer In pixels
          InitialQuantizePixel(Color.FromArgb(pixel))
        Next
      End If

      Dim output As New Bitmap(width, height, PixelFormat.Format8bppIndexed)
      output.Palette = GetPalette(output.Palette)
      Dim indexes(width - 1) As Byte
      Dim outData As BitmapData = output.LockBits(bounds, ImageLockMode.WriteOnly, PixelFormat.Format8bppIndexed)
      For y As Integer = 0 To height - 1
        For x As Integer = 0 To width - 1
          indexes(x) = QuantizePixel(Color.FromArgb(pixels(y * width + x)))
        Next
        Marshal.Copy(indexes, 0, IntPtr.Add(outData.Scan0, y * outData.Stride), width)
      Next
      output.UnlockBits(outData)
      Return output
    End Function

    ''' <summary>
    ''' First pass: sees every pixel before the palette is made.
    ''' </summary>
    Protected Overridable Sub InitialQuantizePixel(ByVal pixel As Color)
    End Sub

    ''' <summary>
    ''' Second pass: the palette index of a pixel.
    ''' </summary>
    Protected MustOverride Function QuantizePixel(ByVal pixel As Color) As Byte

    ''' <summary>
    ''' Fills the output's palette.
    ''' </summary>
    Protected MustOverride Function GetPalette(ByVal original As ColorPalette) As ColorPalette

  End Class

End Namespace
