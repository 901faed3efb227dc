' Serializable list of a value's users that also keeps, in ValueInfo, the value it was created
' for.
Imports Braretix.Shared.Collections

Namespace Configuration.IP.SmartSense
    <Serializable()>
    Public Class SmartSenseValueUserCollection
        Inherits PowerList(Of ISmartSenseValueUser)

        Public ReadOnly Property ValueInfo As SmartSenseValue

        Public Sub New(value As SmartSenseValue)
            Me.ValueInfo = value
        End Sub

    End Class
End Namespace
