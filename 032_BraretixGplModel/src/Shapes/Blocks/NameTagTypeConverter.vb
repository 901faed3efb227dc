' Supplies the property grid with the names of outgoing tags a TagName can point to, while still
' letting the user type any string. Values pass through as strings in both directions, so the real
' work is gathering and sorting the candidate names.
Imports System.ComponentModel
Imports System.Globalization

Namespace Shapes.Blocks
Public Class NameTagTypeConverter
    Inherits TypeConverter
    Public Overrides Function GetStandardValuesSupported(ByVal context As System.ComponentModel.ITypeDescriptorContext) As Boolean
        Return True
    End Function
    Public Overrides Function GetStandardValues(ByVal context As System.ComponentModel.ITypeDescriptorContext) As System.ComponentModel.TypeConverter.StandardValuesCollection
        Dim obj As IncomingTag
        ' In a multi-selection the grid passes an array, and the first selected tag decides the
        ' list.
        If TypeOf context.Instance Is Array Then
            obj = CType(CType(context.Instance, Array).GetValue(0), IncomingTag)
        Else
            obj = context.Instance
        End If

        Return New StandardValuesCollection(NameTagTypeConverter.GetOutgoingTagNames(obj))
    End Function

    ''' <summary>
    ''' With a project, tags are gathered from the whole project when the block sits in a
    ''' DrawingDocument, and from its own document otherwise. Empty names are skipped, duplicates
    ''' are kept and the result is sorted. Without a project the list is empty.
    ''' </summary>
    Public Shared Function GetOutgoingTagNames(ByVal objectToEdit As IncomingTag) As List(Of String)
        Dim outgoingTagNames As New List(Of String)
        If objectToEdit.Project IsNot Nothing Then
            Dim outgoingTags As List(Of Shape)
            If TypeOf objectToEdit.Document Is DrawingDocument Then
                outgoingTags = objectToEdit.Project.GetShapesOfType(GetType(OutgoingTag), False)
            Else
                outgoingTags = objectToEdit.Document.GetShapesOfType(GetType(OutgoingTag), False)
            End If
            For Each shp As OutgoingTag In outgoingTags
                If Not String.IsNullOrEmpty(shp.TagName) Then
                    outgoingTagNames.Add(shp.TagName)
                End If
            Next
            outgoingTagNames.Sort()
        End If
        Return outgoingTagNames
    End Function

    Public Overloads Overrides Function CanConvertFrom(ByVal context As System.ComponentModel.ITypeDescriptorContext,
                                                       ByVal sourceType As System.Type) As Boolean
        If sourceType Is GetType(String) Then
            Return True
        Else
            Return MyBase.CanConvertFrom(context, sourceType)
        End If
    End Function

    Public Overrides Function ConvertFrom(ByVal context As System.ComponentModel.ITypeDescriptorContext,
                                          ByVal culture As System.Globalization.CultureInfo, ByVal value As Object) As Object
        ' String input is returned unchanged; trimming happens in the IncomingTag.TagName setter.
        If TypeOf value Is String Then
            Return value
        End If
        Return MyBase.ConvertFrom(context, culture, value)
    End Function

    Public Overrides Function ConvertTo(ByVal context As System.ComponentModel.ITypeDescriptorContext,
                                        ByVal culture As System.Globalization.CultureInfo, ByVal value As Object, ByVal destinationType As System.Type) As Object
        If destinationType Is GetType(String) Then
            Return CStr(value)
        End If
        Return MyBase.ConvertTo(context, culture, value, destinationType)
    End Function

    ''' <summary>
    ''' False lets the user enter a name that has no matching outgoing tag yet.
    ''' </summary>
    Public Overrides Function GetStandardValuesExclusive(context As ITypeDescriptorContext) As Boolean
        Return False
    End Function
End Class
End Namespace
