Namespace Lon.Xif
    <AttributeUsage((AttributeTargets.Enum + AttributeTargets.Field))>
    Public Class ConstantValueAttribute
        Inherits DisplayNameAttribute

#Region "Constructors"

        Public Sub New(owner As Object, numericvalue As Integer, displayname As String)
            ' NumericValue comes from numericvalue, not from owner.
            MyBase.New(owner, numericvalue, displayname)
            ' FieldDiscrete is set after the base call, so it is the type that remains.
            MyBase.FieldType = GetType(FieldDiscrete)
        End Sub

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
