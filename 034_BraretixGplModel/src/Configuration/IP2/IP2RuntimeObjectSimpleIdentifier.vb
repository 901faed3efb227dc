' Identifies a runtime object by its type plus one integer id, and exposes both through
' IIP2RuntimeObjectIdentifier. The id is a property registered under the name "Id", added after
' the base class registers "Type". IsEqual first runs the base type comparison and then requires
' the other identifier to be of this same class with the same id.
Imports Braretix.Shared.Properties
Imports System.Runtime.Serialization

Namespace Configuration.IP2
	''' <summary>
	''' Runtime object descriptor
	''' </summary>
	Public Class IP2RuntimeObjectSimpleIdentifier
		Inherits IP2RuntimeObjectIdentifier
		Implements IIP2RuntimeObjectIdentifier

#Region "Properties"

		''' <summary>
		''' The object's identifier.
		''' </summary>
		<System.ComponentModel.DefaultValue(-1)>
		Public Overridable ReadOnly Property Id As GenericProperty(Of Integer)
			Get
				Return DirectCast(Properties("Id"), GenericProperty(Of Integer))
			End Get
		End Property

#End Region

#Region "IIP2RuntimeObjectIdentitier implementation"

		Private ReadOnly Property IIP2RuntimeObjectIdentifier_Type As IP2RuntimeObjectType Implements IIP2RuntimeObjectIdentifier.Type
			Get
				Return Me.Type.Value
			End Get
		End Property

		Private ReadOnly Property IIP2RuntimeObjectIdentifier_Id As Integer Implements IIP2RuntimeObjectIdentifier.Id
			Get
				' Returns the stored id as is, with no module part combined in, so an id of 5 is
				' reported as 5.
				Return Me.Id.Value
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
		''' <param name="type">object type</param>
		''' <param name="id">object id</param>
		Public Sub New(type As IP2RuntimeObjectType, id As Integer)
			MyBase.New(type)
			Me.Id.Value = id
		End Sub

		''' <summary>
		''' Constructor for deserialization
		''' </summary>
		''' <param name="info">serialization info</param>
		''' <param name="context">context</param>
		Protected Sub New(info As SerializationInfo, context As StreamingContext)
			MyBase.New(info, context)
		End Sub

		''' <inheritdoc/>
		Protected Overrides Sub InitializeProperties()
			MyBase.InitializeProperties()
			' The Id getter reads this entry by the exact name "Id", so the two names must stay
			' the same.
			AddProperty(New GenericProperty(Of Integer)(Me, "Id"))
			Save()
		End Sub

		''' <inheritdoc/>
		Public Overrides Function IsEqual(otherIdentifier As IP2RuntimeObjectIdentifier) As Boolean
			If Not MyBase.IsEqual(otherIdentifier) Then
				Return False
			End If

			' Another identifier class with the same type, such as a module-based one, casts to
			' Nothing here and so never compares equal.
			Dim simpleIdentifier As IP2RuntimeObjectSimpleIdentifier = TryCast(otherIdentifier, IP2RuntimeObjectSimpleIdentifier)

			If simpleIdentifier Is Nothing Then
				Return False
			ElseIf Me.Id.Value <> simpleIdentifier.Id.Value Then
				Return False
			End If

			Return True
		End Function

#End Region

	End Class

End Namespace
