Namespace Lon.Xif
    <AttributeUsage((AttributeTargets.Enum + AttributeTargets.Field))>
    Public Class ConstantStringValueAttribute
        Inherits DisplayNameAttribute

#Region "Constructors"

        Public Sub New(owner As Object, value As String, displayname As String)
            ' This base overload sets NumericValue only when owner is numeric.
            MyBase.New(owner, displayname)
            Me.Value = value
            ' FieldDiscrete replaces any field type set by the base constructor.
            MyBase.FieldType = GetType(FieldDiscrete)
        End Sub

#End Region

#Region "Properties"

        Public Property Value As String

#End Region

#Region " Functions "

        'When it returns true, Networks -> NetworkSegments -> Devices -> Member -> Field
        ' when it returns false, Networks -> NetworkSegments -> Devices -> Device
        Public Overrides Function IsVariable() As Boolean
            Return False
        End Function

#End Region

    End Class
End Namespace
