Imports Braretix.Network.Data
Imports Braretix.Network.Data.Units

Namespace Views.Template.Editors

	Partial Class DefaultLayoutNumericPropertyEditor

		''' <summary>
		''' The unit the value is shown and edited in. Nothing shows the value in its base units.
		''' Has no effect on a bound property without units.
		''' </summary>
		Private WriteOnly Property EditionUnit As Unit
			Set(value As Unit)
				Dim prop As IPropertyWithUnits = TryCast(Me.BoundProperty, IPropertyWithUnits)
				If prop Is Nothing Then Return

				prop.Units = value
				Me.LoadPropertyValue()
			End Set
		End Property

	End Class

End Namespace
