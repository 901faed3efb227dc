Imports System.ComponentModel
Imports Braretix.Gpl.Model.Configuration.ShortStack

Namespace Shapes.Blocks
    ''' <summary>
    ''' Gives a property grid a fixed drop-down of object names. Standard values are both supported
    ''' and exclusive, so only listed names can be chosen.
    ''' </summary>
    Public Class LonMarkObjectNameConverter
        Inherits StringConverter

        Public Overrides Function GetStandardValuesSupported(context As System.ComponentModel.ITypeDescriptorContext) As Boolean
            Return True
        End Function

        Public Overrides Function GetStandardValuesExclusive(context As System.ComponentModel.ITypeDescriptorContext) As Boolean
            Return True
        End Function
        Public Overrides Function GetStandardValues(ByVal context As System.ComponentModel.ITypeDescriptorContext) As System.ComponentModel.TypeConverter.StandardValuesCollection
            Dim objectNames As New List(Of String)
            ' Assumes the edited instance is a single generic object block. A resource is created
            ' inactive at index 0 through its project, and each of the resource's objects adds its
            ' DisplayName in order.
            Dim lonMarkObjectResource As ShortStackGenericLonMarkObjectResource = CType(CType(context.Instance, ShortStack.ShortStackGenericLonMarkObject).Project.ResourceManager.CreateInactiveResource(GetType(ShortStackGenericLonMarkObjectResource), 0), ShortStackGenericLonMarkObjectResource)
            For Each lonMarkObject In lonMarkObjectResource.LonMarkObjects
                objectNames.Add(lonMarkObject.DisplayName)
            Next
            Return New StandardValuesCollection(objectNames)
        End Function

    End Class
End Namespace
