Namespace UI.UIPlatforms.IP.MBus

	Partial Class MBusPointSelectionForm

		Protected Overrides Sub Dispose(disposing As Boolean)
			Me.SelectionPredicate = Nothing
			Me.DeviceInfo = Nothing
			m_DiscoveryManager = Nothing

			MyBase.Dispose(disposing)
		End Sub

	End Class

End Namespace
