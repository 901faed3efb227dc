' Converts single-precision values to and from text for the property grid, and decides for each
' edited object whether NaN and the infinities are allowed. The decision comes from the project's
' device platform: an unbounded numeric range allows them and a bounded one forbids them. It
' applies both when parsing typed text and when offering drop-down values.
Imports System.ComponentModel
Imports System.Globalization
Imports Braretix.Shared.Tools

Namespace Shapes.Blocks
    Public Class SingleValueConverter
        Inherits StringConverter

        Public Overrides Function ConvertFrom(ByVal context As System.ComponentModel.ITypeDescriptorContext,
                                              ByVal culture As System.Globalization.CultureInfo, ByVal value As Object) As Object
            Dim text As String = TryCast(value, String)

            If text Is Nothing Then
                Return MyBase.ConvertFrom(context, culture, value)
            End If
            Dim value1 As Single
            ' Text is parsed as a double and narrowed to Single, so a number beyond Single range
            ' such as 1e40 becomes infinity here. On a bounded platform it is then rejected just
            ' like a typed infinity.
            value1 = NumberTools.ParseDouble(text)
            If Me.IsSpecialValuesSupported(context) Then
                Return value1
            Else
                If Single.IsInfinity(value1) OrElse Single.IsNaN(value1) Then
                    Throw New ArgumentException("Infinity and null values are not supported by the current platform.")
                Else
                    Return value1
                End If
            End If
        End Function

        Public Overrides Function ConvertTo(ByVal context As System.ComponentModel.ITypeDescriptorContext, ByVal culture As System.Globalization.CultureInfo, ByVal value As Object, ByVal destinationType As System.Type) As Object
            If destinationType IsNot GetType(String) Then
                Return MyBase.ConvertTo(context, culture, value, destinationType)
            End If
            Return PortFormat.GetFormattedSingle(CType(value, Single), -1)
        End Function

        ''' <summary>
        ''' The three special values are listed only when allowed. Exclusivity keeps the base
        ''' default, so ordinary numbers can still be typed.
        ''' </summary>
        Public Overrides Function GetStandardValuesSupported(context As System.ComponentModel.ITypeDescriptorContext) As Boolean
            Return IsSpecialValuesSupported(context)
        End Function

        Public Overrides Function GetStandardValues(ByVal context As System.ComponentModel.ITypeDescriptorContext) As System.ComponentModel.TypeConverter.StandardValuesCollection
            Dim list As New List(Of Single)
            list.Add(Single.NaN)
            list.Add(Single.PositiveInfinity)
            list.Add(Single.NegativeInfinity)
            Return New StandardValuesCollection(list)
        End Function

        ''' <summary>
        ''' Allows special values whenever it cannot tell: no context, an object that is neither a
        ''' port nor a block, or a block with no project or platform. A port is judged by its owning
        ''' block, and in a multi-selection the first object decides. Example: a platform whose
        ''' range has MinValue -1000 is above Single.MinValue, so the result is False.
        ''' </summary>
        Private Function IsSpecialValuesSupported(ByVal context As System.ComponentModel.ITypeDescriptorContext) As Boolean
            If context Is Nothing Then
                Return True
            End If

            Dim instance As Object
            If TypeOf context.Instance Is Array Then
                instance = CType(context.Instance, Array).GetValue(0)
            Else
                instance = context.Instance
            End If
            Dim blk As Block
            If TypeOf instance Is IPort Then
                blk = CType(instance, IPort).Block
            ElseIf TypeOf instance Is Block Then
                blk = (CType(instance, Block))
            Else
                Return True
            End If

            If blk.Project IsNot Nothing AndAlso blk.Project.DevicePlatform IsNot Nothing Then
                If blk.Project.DevicePlatform.GetNumericValuesRange.MinValue <= Single.MinValue Then
                    ' No boundaries on data type
                    Return True
                Else
                    ' Platform has boundaries, do not support special values.
                    Return False
                End If
            Else
                Return True
            End If
        End Function

    End Class
End Namespace
