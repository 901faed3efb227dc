Imports Braretix.Shared.Properties
Imports System.Runtime.Serialization

Namespace Configuration.IP2
	''' <summary>
	''' Runtime object descriptor abstract base class. The object descriptor indicates the runtime type
	''' of an object as well as its unique identifier.
	''' </summary>
	Public MustInherit Class IP2RuntimeObjectIdentifier
		Inherits Component

#Region "Properties"

		''' <summary>
		''' The name is removed from this component as it is not used. See inherited name property for more details
		''' </summary>
		<System.ComponentModel.Browsable(False)>
		Public Overrides ReadOnly Property Name As GenericProperty(Of String)
			Get
				Return MyBase.Name
			End Get
		End Property

		''' <summary>
		''' The object type
		''' </summary>
		<ValueRepresentation(ValueRepresentation.STR)>
		<System.ComponentModel.DefaultValue(IP2RuntimeObjectType.Undefined)>
		Public ReadOnly Property Type As GenericProperty(Of IP2RuntimeObjectType)
			Get
				Return DirectCast(Properties("Type"), GenericProperty(Of IP2RuntimeObjectType))
			End Get
		End Property

#End Region

#Region "Public methods"

		''' <summary>
		''' Constructor
		''' </summary>
		Public Sub New()
		End Sub

		''' <summary>
		''' Constructor
		''' </summary>
		''' <param name="type">Device template runtime object type</param>
		Public Sub New(type As IP2RuntimeObjectType)
			' Only the type is set here. Subclass constructors assign their own ids after this.
			Me.Type.Value = type
		End Sub

		''' <summary>
		''' Constructor for deserialization
		''' </summary>
		''' <param name="info">serialization info</param>
		''' <param name="context">streaming context</param>
		Protected Sub New(info As SerializationInfo, context As StreamingContext)
			MyBase.New(info, context)
		End Sub

		''' <inheritdoc/>
		Protected Overrides Sub InitializeProperties()
			MyBase.InitializeProperties()
			' The name "Type" must match the lookup in the Type getter.
			AddProperty(New GenericProperty(Of IP2RuntimeObjectType)(Me, "Type"))
			Save()
		End Sub

		''' <summary>
		''' Compare <paramref name="identifier1"/> with <paramref name="identifier2"/>
		''' </summary>
		''' <param name="identifier1">first identifier</param>
		''' <param name="identifier2">second identifier</param>
		''' <returns><c>True</c> if both identifiers are set and equal</returns>
		Public Shared Function AreEqual(identifier1 As IP2RuntimeObjectIdentifier, identifier2 As IP2RuntimeObjectIdentifier) As Boolean
			' Nothing on either side gives False, even when both are Nothing, so two unset
			' identifiers are never equal.
			If identifier1 Is Nothing OrElse identifier2 Is Nothing Then
				Return False
			Else
				' The override of identifier1 decides. The shown subclasses each reject the other
				' kind, so for them the result does not depend on argument order.
				Return identifier1.IsEqual(identifier2)
			End If
		End Function

		''' <summary>
		''' Compare this instance to <paramref name="otherIdentifier"/>
		''' </summary>
		''' <param name="otherIdentifier">identifier to compare with</param>
		''' <returns><c>True</c> if the identifiers are equal</returns>
		Public Overridable Function IsEqual(otherIdentifier As IP2RuntimeObjectIdentifier) As Boolean
			' The base compares only the type. Subclasses call this first and then compare their
			' own ids.
			If otherIdentifier Is Nothing Then
				Return False
			ElseIf Me.Type.Value <> otherIdentifier.Type.Value Then
				Return False
			End If

			Return True
		End Function

#End Region

	End Class

End Namespace
