Imports Braretix.Gpl.Model.Shapes.Blocks

Namespace UIPlatforms.NeuronChip
''' <summary>
''' Shows the floating pair of a FloatingOutput block in the property grid, as the list of pairs
''' does: "Floating Output 1" for index 0, "Not Set" when no pair is linked.
''' </summary>
Public Class FloatingOutputTypeConverter
    Inherits System.ComponentModel.TypeConverter

    Public Overloads Overrides Function GetStandardValuesSupported _
    (context As System.ComponentModel.ITypeDescriptorContext) As Boolean
        Return False
    End Function

    Public Overloads Overrides Function ConvertTo _
    (context As System.ComponentModel.ITypeDescriptorContext, culture As Globalization.CultureInfo, value As Object, destinationType As Type) As Object
        If destinationType Is GetType(String) AndAlso TypeOf context?.Instance Is FloatingOutput Then
            Dim floatingBlock As FloatingOutput = CType(context.Instance, FloatingOutput)
            If floatingBlock.IndexProperty.Resource Is Nothing Then
                Return "Not Set"
            End If
            Return "Floating Output " & (floatingBlock.Index + 1)
        End If
        Return MyBase.ConvertTo(context, culture, value, destinationType)
    End Function

End Class
End Namespace
