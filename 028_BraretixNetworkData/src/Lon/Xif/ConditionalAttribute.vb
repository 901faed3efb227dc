' Attribute that carries one string for an enum or field; Value starts empty, and the constructor
' overwrites it.
Namespace Lon.Xif
    <AttributeUsage((AttributeTargets.Enum + AttributeTargets.Field))>
    Public Class ConditionalAttribute
        Inherits Attribute

#Region "Constructors"

        Public Sub New(value As String)
            MyBase.New()
            Me.Value = value
        End Sub

#End Region

#Region "Properties"

        Public Property Value() As String = String.Empty

#End Region

    End Class
End Namespace
