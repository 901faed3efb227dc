Imports Braretix.Shared.Properties
Imports System.Runtime.Serialization

Namespace Configuration.IP2
	''' <summary>
	''' Runtime object descriptor
	''' </summary>
	Public Class IP2RuntimeObjectModuleBasedIdentifier
		Inherits IP2RuntimeObjectIdentifier
		Implements IIP2RuntimeObjectIdentifier

#Region "Properties"

		''' <summary>
		''' The object's module id.
		''' </summary>
		<System.ComponentModel.DefaultValue(-1)>
		Public Overridable ReadOnly Property ModuleId As GenericProperty(Of Integer)
			Get
				Return DirectCast(Properties("ModuleId"), GenericProperty(Of Integer))
			End Get
		End Property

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
				' The interface id is the packed module and object id, not the Id property. For
				' example, module 2 and id 5 give 131077.
				Return CInt(EncodeId(Me.ModuleId.Value, Me.Id.Value))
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
		''' <param name="moduleId">object module id</param>
		''' <param name="id">object id</param>
		Public Sub New(type As IP2RuntimeObjectType, moduleId As Integer, id As Integer)
			MyBase.New(type)
			Me.ModuleId.Value = moduleId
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
			' These names must match the lookups in the ModuleId and Id getters.
			AddProperty(New GenericProperty(Of Integer)(Me, "ModuleId"))
			AddProperty(New GenericProperty(Of Integer)(Me, "Id"))
			Save()
		End Sub

		''' <inheritdoc/>
		Public Overrides Function IsEqual(otherIdentifier As IP2RuntimeObjectIdentifier) As Boolean
			' The types must match before any id is compared.
			If Not MyBase.IsEqual(otherIdentifier) Then
				Return False
			End If

			' Any other identifier kind is never equal to a module-based one, even with the same
			' type.
			Dim moduleBasedIdentifier As IP2RuntimeObjectModuleBasedIdentifier = TryCast(otherIdentifier, IP2RuntimeObjectModuleBasedIdentifier)

			If moduleBasedIdentifier Is Nothing Then
				Return False
			ElseIf Me.ModuleId.Value <> moduleBasedIdentifier.ModuleId.Value Then
				Return False
			ElseIf Me.Id.Value <> moduleBasedIdentifier.Id.Value Then
				Return False
			End If

			Return True
		End Function

#End Region

#Region "Shared methods"

		''' <summary>
		''' Encode an id based on a module id and an id for the connexion manager
		''' </summary>
		''' <param name="moduleId">id of the module</param>
		''' <param name="id">the id of the object</param>
		''' <returns>the encoded id</returns>
		Public Shared Function EncodeId(moduleId As Integer, id As Integer) As Object
			' The module id fills the upper 16 bits and the id the lower 16: 2 << 16 Or 5 =
			' &H20005 = 131077. An id outside 0..65535 overlaps the module bits. For example, -1
			' for either part gives -1. A module id above 32767 makes the result negative. The
			' result is returned boxed as Object.
			Return moduleId << 16 Or id
		End Function

		''' <summary>
		''' Decode element module id
		''' </summary>
		''' <param name="encodedId">encoded id</param>
		''' <param name="moduleId">returned module id</param>
		''' <param name="id">returned id</param>
		Public Shared Sub DecodeId(encodedId As Integer, ByRef moduleId As Integer, ByRef id As Integer)
			' The right shift keeps the sign, so a negative encoded value gives a negative module
			' id. The id always comes back in 0..65535. 131077 decodes to module 2 and id 5.
			moduleId = CInt((encodedId >> 16))
			id = encodedId And &HFFFF
		End Sub

#End Region

	End Class

End Namespace
