' Reads the integer setting smartVueMotionApplicationType from the configuration section
' registered under DeviceConfiguration/Common. The getter looks the value up through the base
' section's indexer using the shared property descriptor declared below.
Imports Braretix.Shared.Configuration

Namespace Configuration.Common
	<ConfigurationSectionName("DeviceConfiguration/Common")> _
	Public Class ConfigurationSection
		Inherits WritableSection

		Private Shared _SmartVueMotionApplicationType As New System.Configuration.ConfigurationProperty("smartVueMotionApplicationType", GetType(Int32))
		Public Sub New()

		End Sub

		<System.Configuration.ConfigurationProperty("smartVueMotionApplicationType")> _
		Public ReadOnly Property SmartVueMotionApplicationType() As Integer
			Get
				Return CInt(Me(_SmartVueMotionApplicationType))
			End Get
		End Property
	End Class
End Namespace
