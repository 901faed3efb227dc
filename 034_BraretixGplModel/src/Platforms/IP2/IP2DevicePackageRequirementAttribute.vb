' Marks a class as needing a named device package, optionally at a minimum version; AllowMultiple
' lets one class list several packages.
Option Strict On
Option Explicit On

Namespace Platforms.IP2
	''' <summary>
	''' Used to specify that a class must be run on a Device that has a specific package installed.
	''' </summary>
	<AttributeUsage(AttributeTargets.Class, AllowMultiple:=True)>
	Public Class IP2DevicePackageRequirementAttribute
		Inherits Attribute

		Private _Name As String
		Public ReadOnly Property Name() As String
			Get
				Return _Name
			End Get
		End Property

		Private _MinimumVersion As Version
		Public ReadOnly Property MinimumVersion() As Version
			Get
				Return _MinimumVersion
			End Get
		End Property

		Public ReadOnly Property MinimumVersionSpecified() As Boolean
			Get
				Return MinimumVersion <> IP2DeviceRequirementManager.DefaultPackageVersion
			End Get
		End Property

		Private _MinimumVersionAsString As String
		Public ReadOnly Property MinimumVersionAsString() As String
			Get
				Return _MinimumVersionAsString
			End Get
		End Property

		Public Sub New(name As String)
			Me.New(name, String.Empty)
		End Sub

		Public Sub New(name As String, minimumVersionAsString As String)
			_Name = name
			' The raw string is kept so error messages can show the version exactly as written.
			_MinimumVersionAsString = minimumVersionAsString
			_MinimumVersion = IP2DeviceRequirementManager.ParseDevicePackageVersion(minimumVersionAsString)
		End Sub

	End Class
End Namespace
