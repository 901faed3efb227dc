Imports System.ComponentModel
Imports System.Globalization
Imports Braretix.Gpl.Model

Namespace Documents

    ''' <summary>
    ''' Shows a programming sheet size, held in pixels, in the user's measurement system
    ''' ("215.9 x 279.4 mm") and reads a size typed in that system ("215.9 x 279.4").
    ''' </summary>
    Public Class PageSizeTypeConverter
        Inherits TypeConverter

        Private Shared ReadOnly Property DisplayUnit() As Network.Data.MeasurementSystem
            Get
                Return CType(My.Settings.MeasurementSystem, Network.Data.MeasurementSystem)
            End Get
        End Property

        Public Overrides Function CanConvertFrom(ByVal context As ITypeDescriptorContext, ByVal sourceType As Type) As Boolean
            Return sourceType Is GetType(String) OrElse MyBase.CanConvertFrom(context, sourceType)
        End Function

        Public Overrides Function CanConvertTo(ByVal context As ITypeDescriptorContext, ByVal destinationType As Type) As Boolean
            Return destinationType Is GetType(String) OrElse MyBase.CanConvertTo(context, destinationType)
        End Function

        ''' <summary>
        ''' The first two numbers of the text are the width and the height; any unit name is ignored.
        ''' A size outside the allowed range throws, with the allowed range in the message.
        ''' </summary>
        Public Overrides Function ConvertFrom(ByVal context As ITypeDescriptorContext, ByVal culture As CultureInfo, ByVal value As Object) As Object
            If Not TypeOf value Is String Then Return MyBase.ConvertFrom(context, culture, value)
            Dim numbers As String() = CStr(value).Split(New Char() {"x"c, "X"c, " "c, ";"c}, StringSplitOptions.RemoveEmptyEntries).Where(Function(part) IsNumeric(part)).ToArray
            If numbers.Length < 2 Then Throw New ArgumentException(DrawingDocument.GetPageSizeErrorInfo(Size.Empty, DisplayUnit, False))
            Dim pixelSize As Size = DrawingDocument.GetPixelSizeOnMeasurementSystem(numbers(0), numbers(1), DisplayUnit)
            If Not CBool(DrawingDocument.IsPageSizeValid(pixelSize)) Then Throw New ArgumentException(DrawingDocument.GetPageSizeErrorInfo(pixelSize, DisplayUnit, False))
            Return pixelSize
        End Function

        Public Overrides Function ConvertTo(ByVal context As ITypeDescriptorContext, ByVal culture As CultureInfo, ByVal value As Object, ByVal destinationType As Type) As Object
            If destinationType Is GetType(String) AndAlso TypeOf value Is Size Then
                Dim pixelSize As Size = CType(value, Size)
                Return String.Format("{0:0.##} x {1:0.##} {2}",
                                     DrawingDocument.GetValueOnMeasurementSystemFromPixel(pixelSize.Width, DisplayUnit),
                                     DrawingDocument.GetValueOnMeasurementSystemFromPixel(pixelSize.Height, DisplayUnit),
                                     DrawingDocument.GetUnitNameOnMeasurementSystem(DisplayUnit))
            End If
            Return MyBase.ConvertTo(context, culture, value, destinationType)
        End Function

    End Class

End Namespace
