' Base class for elements stored in a DynamicConfigHolder. Only the holder sets the
' back-reference, through the Friend SetHolder, and the reference is not serialized. It is
' restored when the holder reattaches its elements after deserialization.
Namespace Configuration.Common.Dynamic
	<Serializable()> _
	Public MustInherit Class DynamicConfigObject
		Inherits [Shared].Properties.Component

		<NonSerialized()> Private m_Holder As DynamicConfigHolder

		<ComponentModel.Browsable(False)> Public ReadOnly Property Holder() As DynamicConfigHolder
			Get
				Return Me.m_Holder
			End Get
		End Property

		Public Sub New()
			MyBase.New(String.Empty)
		End Sub

		Protected Sub New(ByVal info As System.Runtime.Serialization.SerializationInfo, ByVal context As System.Runtime.Serialization.StreamingContext)
			MyBase.New(info, context)
		End Sub

		Friend Sub SetHolder(ByVal holder As DynamicConfigHolder)
			Me.m_Holder = holder
			' Raised even when the same holder is set again; derived classes override
			' OnHolderChanged to react.
			Me.OnHolderChanged(New EventArgs)
		End Sub

		Protected Overridable Sub OnHolderChanged(ByVal e As EventArgs)

		End Sub
	End Class
End Namespace
