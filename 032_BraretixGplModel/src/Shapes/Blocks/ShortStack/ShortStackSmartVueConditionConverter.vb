' Gives the Condition properties of the condition and condition-selector blocks a drop-down of
' condition names, read from the project's SmartVueResource scene manager. Strings pass through
' unchanged in both directions, and the list is marked exclusive, so the grid offers only the
' listed names.
Imports System.ComponentModel
Imports Braretix.Gpl.Model.Configuration.ShortStack

Namespace Shapes.Blocks.ShortStack
    Public Class ShortStackSmartVueConditionConverter
        Inherits TypeConverter

        Overrides Function GetStandardValuesSupported(ByVal context As System.ComponentModel.ITypeDescriptorContext) As Boolean
            'We support a pick list
            Return True
        End Function

        Overrides Function GetStandardValues(ByVal context As System.ComponentModel.ITypeDescriptorContext) As StandardValuesCollection
            Dim editedShape As Shape
            ' With several blocks selected, the grid passes an array, and only the first shape's
            ' project is used to build the list.
            If TypeOf context.Instance Is Array Then
                editedShape = CType(CType(context.Instance, Array).GetValue(0), Shape)
            Else
                editedShape = CType(context.Instance, Shape)
            End If

            Return New StandardValuesCollection(GetConditionNames(editedShape))
        End Function

        ''' <summary>
        ''' Shared so it can be called without a converter instance. Without a project it returns an
        ''' empty list. Conditions with an empty name or an Index of 0 or less are skipped,
        ''' duplicates are kept, and the result is sorted with the default string comparer. For
        ''' example, conditions with Index 0 "Idle", Index 1 "Occupied" and Index 2 "" give just
        ''' "Occupied".
        ''' </summary>
        Public Shared Function GetConditionNames(objectToEdit As Shape) As List(Of String)

            Dim conditionNameList = New List(Of String)

            If objectToEdit.Project Is Nothing Then
                Return conditionNameList
            End If


            ' The SmartVueResource is obtained through CreateNextResource with Nothing as the
            ' second argument; only its SceneManager's Conditions are read.
            Dim CSResource = DirectCast(objectToEdit.Project.ResourceManager.CreateNextResource(GetType(SmartVueResource), Nothing), SmartVueResource)
            For Each cndtn In CSResource.SceneManager.Conditions
                If Not String.IsNullOrEmpty(cndtn.Name.Value) Then
                    If cndtn.Index > 0 Then
                        conditionNameList.Add(cndtn.Name.Value)
                    End If
                End If
            Next

            conditionNameList.Sort()

            Return conditionNameList


        End Function

        Overrides Function CanConvertFrom(ByVal context As System.ComponentModel.ITypeDescriptorContext, ByVal sourceType As System.Type) As Boolean
            If sourceType Is GetType(String) Then
                Return True
            End If
            Return MyBase.CanConvertFrom(context, sourceType)
        End Function

        Overrides Function ConvertFrom(ByVal context As System.ComponentModel.ITypeDescriptorContext, ByVal culture As System.Globalization.CultureInfo, ByVal value As Object) As Object
            If TypeOf value Is String Then
                Return value
            Else
                Return MyBase.ConvertFrom(context, culture, value)
            End If
        End Function

        Overrides Function ConvertTo(ByVal context As System.ComponentModel.ITypeDescriptorContext, ByVal culture As System.Globalization.CultureInfo, ByVal value As Object, ByVal destinationType As System.Type) As Object
            If destinationType Is GetType(String) Then
                Return CType(value, String)
            Else
                Return MyBase.ConvertTo(context, culture, value, destinationType)
            End If
        End Function

        ''' <summary>
        ''' Returning True together with GetStandardValuesSupported limits entry to the pick list
        ''' instead of free text.
        ''' </summary>
        Overrides Function GetStandardValuesExclusive(ByVal context As System.ComponentModel.ITypeDescriptorContext) As Boolean
            Return True
        End Function
    End Class
End Namespace
