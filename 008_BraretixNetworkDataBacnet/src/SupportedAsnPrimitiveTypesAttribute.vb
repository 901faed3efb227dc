' Attribute that marks a field or property with the ASN primitive types it supports; the
' constructor copies the given types into a list exposed through a property.
Imports System
Imports System.Collections.Generic

<AttributeUsage(AttributeTargets.Field Or AttributeTargets.[Property])>
Public NotInheritable Class SupportedAsnPrimitiveTypesAttribute
	Inherits Attribute
	Public ReadOnly Property SupportedPrimitiveTypes() As List(Of Asn.AsnPrimitiveType)
		Get
			Return m_SupportedPrimitiveTypes
		End Get
	End Property
	Private m_SupportedPrimitiveTypes As New List(Of Asn.AsnPrimitiveType)()

	''' <summary>
	''' Types are added in argument order; duplicates are kept, and calling with no arguments leaves
	''' the list empty.
	''' </summary>
	Public Sub New(ParamArray supportedObjectTypes As Asn.AsnPrimitiveType())
		For Each primitiveType As Asn.AsnPrimitiveType In supportedObjectTypes
				m_SupportedPrimitiveTypes.Add(primitiveType)
		Next
	End Sub
End Class
