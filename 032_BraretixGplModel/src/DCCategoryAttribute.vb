' A category attribute whose text is a resource key. On first read, the category is looked up in
' the model's string resources.
Imports System.ComponentModel
Imports System.Linq

<AttributeUsage(AttributeTargets.All)> _
Public Class DCCategoryAttribute
    Inherits CategoryAttribute

    Public Sub New(ByVal resxId As String)
        MyBase.New(resxId)
    End Sub

    Protected Overrides Function GetLocalizedString(value As String) As String
        Return My.Resources.Model_Strings.ResourceManager.GetString(value)
    End Function

End Class
