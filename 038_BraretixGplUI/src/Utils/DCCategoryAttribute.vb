' Category attribute whose name is looked up by resource id in the UI string resources, giving
' property grids localized category names.
Namespace Utils
<AttributeUsage(AttributeTargets.All)> _
Public Class DCCategoryAttribute
    Inherits System.ComponentModel.CategoryAttribute

    Public Sub New(ByVal resxId As String)
        MyBase.New(resxId)
    End Sub

    ''' <summary>
    ''' The base class calls this with the id given to the constructor and uses the returned
    ''' resource text as the shown category.
    ''' </summary>
    Protected Overrides Function GetLocalizedString(ByVal value As String) As String
        Return My.Resources.UI_Strings.ResourceManager.GetString(value)
    End Function
End Class
End Namespace
