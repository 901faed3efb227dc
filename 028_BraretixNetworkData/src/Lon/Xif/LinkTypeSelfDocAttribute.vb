' Link type attribute that takes only the owner, the display name and the linked type; it sets
' FieldType to FieldEnum, the same value LinkTypeAttribute already assigned.
Namespace Lon.Xif
    ''' <summary>
    ''' Represents the display string attribute
    ''' </summary>
    <AttributeUsage((AttributeTargets.Enum + AttributeTargets.Field))>
    Public Class LinkTypeSelfDocAttribute
        Inherits LinkTypeAttribute

#Region "Constructors"

        Public Sub New(owner As Object, displayname As String, typetolink As Type)
            MyBase.New(owner, displayname, typetolink)
            Me.FieldType = GetType(FieldEnum)
        End Sub

#End Region

    End Class
End Namespace
