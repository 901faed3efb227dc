' Marks a field with a single wildcard string, read back through Wildcard. AllowMultiple is False,
' so each field carries at most one.
Namespace Model.Configuration.IP.NLight

	<AttributeUsage(AttributeTargets.Field, AllowMultiple:=False)>
	Public Class NLightChannelGatewayWildcardAttribute
		Inherits Attribute

#Region " Private Members "

		Private m_Wildcard As String

#End Region

#Region " Properties "

		Public ReadOnly Property Wildcard As String
			Get
				Return Me.m_Wildcard
			End Get
		End Property

#End Region

#Region " Constructors "

		Public Sub New(ByVal wildcard As String)
			Me.m_Wildcard = wildcard
		End Sub

#End Region

	End Class

End Namespace
