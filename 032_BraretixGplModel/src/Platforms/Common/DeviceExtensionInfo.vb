' Holds identity and version data for a device extension, and GetVersion combines the four version
' parts.
Namespace Platforms.Common
	Public Class DeviceExtensionInfo
		Public Property IsDeviceAvailable As Boolean
		Public Property Name As String
		Public Property Index As Integer
		Public Property HardwareIdentifier As String
		Public Property ModelType As String
		Public Property MajorNumber As Integer
		Public Property MinorNumber As Integer
		Public Property BuildNumber As Integer
		Public Property RevisionNumber As Integer
		Public Property DeviceType As Integer
		''' <summary>
		''' The Version constructor throws if any part is negative; parts 2, 1, 0 and 5 give
		''' 2.1.0.5.
		''' </summary>
		Public Function GetVersion() As Version
			Return New Version(MajorNumber, MinorNumber, BuildNumber, RevisionNumber)
		End Function
	End Class
End Namespace
