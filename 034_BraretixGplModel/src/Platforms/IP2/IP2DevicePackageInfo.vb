' Holds the name, display name and vendor of one package entry read from an XML node; the
' requirement manager uses these to show a readable package name in error messages.
Option Strict On
Option Explicit On

Imports Braretix.Shared.Xml
Imports System.Xml

Namespace Platforms.IP2
	Public Class IP2DevicePackageInfo
	
		Private _Name As String
		Public ReadOnly Property Name() As String
			Get
				Return _Name
			End Get
		End Property

		Private _DisplayName As String
		Public ReadOnly Property DisplayName() As String
			Get
				Return _DisplayName
			End Get
		End Property

		Private _VendorName As String
		Public ReadOnly Property VendorName() As String
			Get
				Return _VendorName
			End Get
		End Property

		Public Sub New(node As XmlNode)
			' A missing attribute gives an empty string rather than Nothing.
			_Name = XmlTools.GetAttributeValue("name", node, String.Empty)
			_DisplayName = XmlTools.GetAttributeValue("displayName", node, String.Empty)
			_VendorName = XmlTools.GetAttributeValue("vendor", node, String.Empty)
		End Sub

	End Class
End Namespace
