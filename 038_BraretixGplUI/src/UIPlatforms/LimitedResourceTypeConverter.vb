' Turns a limited resource's index value into display text. A negative value shows as blank.
' Otherwise the text is the assigned resource's own name, or the resource type's display name
' followed by a one-based number. This works for a single selected object or for several selected
' objects of the same type.
Imports System.ComponentModel
Imports Braretix.Gpl.Model

Namespace UIPlatforms

    Public Class LimitedResourceTypeConverter : Inherits TypeConverter

        Public Overrides Function ConvertTo(ByVal context As ITypeDescriptorContext, ByVal culture As System.Globalization.CultureInfo, ByVal value As Object, ByVal destinationType As System.Type) As Object
            If destinationType Is GetType(String) Then
                ' Any negative value converts to an empty string, before the context instance is
                ' ever looked at.
                If value < 0 Then
                    Return String.Empty
                Else
                    Dim limitedResource As Shapes.Blocks.ILimitedResource
                    ' When the context instance is an array of selected objects, a mix of runtime
                    ' types gives Nothing; otherwise the first element stands in for all of them.
                    If TypeOf context.Instance Is Array Then
                        If Not IsArrayElementsHaveSameType(DirectCast(context.Instance, Array)) Then
                            Return Nothing
                        Else
                            limitedResource = CType(CType(context.Instance, Array).GetValue(0), Shapes.Blocks.ILimitedResource)
                        End If
                    Else
                        limitedResource = CType(context.Instance, Shapes.Blocks.ILimitedResource)
                    End If
                    If limitedResource.IndexProperty.Resource IsNot Nothing Then
                        Return limitedResource.IndexProperty.Resource.GetDefaultNameToDisplay()
                    Else
                        ' One-based fallback label: a value of 0 becomes the resource type's
                        ' display name followed by " 1", and a value of 4 ends in " 5".
                        Return Model.Configuration.ResourceManager.GetResourceDisplayName(limitedResource.ResourceType) & " " & (value + 1)
                    End If
                End If
            End If

            Return MyBase.ConvertTo(context, culture, value, destinationType)
        End Function

        Private Function IsArrayElementsHaveSameType(ByVal array As Array) As Boolean
            ' Starts at 1 because every element is compared with element 0, so an array of zero or
            ' one element returns True.
            For i As Integer = 1 To array.Length - 1
                If array.GetValue(i).GetType <> array.GetValue(0).GetType Then
                    Return False
                End If
            Next i
            Return True
        End Function

    End Class

End Namespace
