Imports Braretix.Gpl.Model.Configuration.IP2.Synchronization
Imports Braretix.Gpl.Model.Platforms.IP2.DeviceTemplates
Imports Braretix.Shared.ObjectWrite.Json
Imports Braretix.Shared.Properties
Imports Braretix.Shared.Tools
Imports System.Runtime.Serialization

Namespace Configuration.IP2
	''' <summary>
	''' IP2 Device runtime object. It can be a folder, an application object or a device template.
	''' </summary>
	<ObjectJsonWriter(GetType(IP2RuntimeObjectJsonWriter))>
	Public Class IP2RuntimeObject
		Inherits Component
		Implements IComponentFormatParameterProvider

#Region "Private Properties"

		''' <summary>
		''' This cache maps object types to collection names. It is shared by every instance and
		''' filled on first request. All reads and writes go through SyncLock on this dictionary.
		''' </summary>
		Private Shared ReadOnly Property _ResolvedObjectTypeDeviceCollectionNames As Dictionary(Of IP2RuntimeObjectType, String) = New Dictionary(Of IP2RuntimeObjectType, String)

#End Region

#Region "Properties"

		''' <summary>
		''' The name is removed from this component as it is replaced by the path and id. See inherited name property for more details
		''' </summary>
		<System.ComponentModel.Browsable(False)>
		Public Overrides ReadOnly Property Name As GenericProperty(Of String)
			Get
				Return MyBase.Name
			End Get
		End Property

		''' <summary>
		''' Runtime object identifier
		''' </summary>
		Public ReadOnly Property Identifier As GenericProperty(Of IIP2RuntimeObjectIdentifier)
			Get
				Return DirectCast(Properties("Identifier"), GenericProperty(Of IIP2RuntimeObjectIdentifier))
			End Get
		End Property

		''' <summary>
		''' The runtime object path
		''' </summary>
		Public ReadOnly Property Path As GenericProperty(Of String)
			Get
				Return DirectCast(Properties("Path"), GenericProperty(Of String))
			End Get
		End Property

#End Region

#Region "Public methods"

		''' <inheritdoc/>
		Public ReadOnly Property FormatParameters() As Dictionary(Of String, ComponentFormatParameter) Implements IComponentFormatParameterProvider.FormatParameters
			Get
				' When the Identifier property object is missing, Nothing here becomes the zero
				' value of the object type enum.
				Dim objectType As IP2RuntimeObjectType = If(Me.Identifier IsNot Nothing, Me.Identifier.Value.Type, Nothing)

				' runtimeTypeCollection comes from the attribute on the object type's enum member,
				' so this getter throws ArgumentException for a type without one. runtimeId is the
				' interface id as a string, or "-1" without an Identifier property.
				Return New Dictionary(Of String, ComponentFormatParameter) From {
						{"runtimeTypeCollection", New ComponentFormatParameter(GetObjectTypeDeviceCollectionName(objectType))},
						{"runtimeId", New ComponentFormatParameter(CStr(If(Me.Identifier IsNot Nothing, Me.Identifier.Value.Id, "-1")))}
				}
			End Get
		End Property

		''' <summary>
		''' Constructor
		''' </summary>
		Public Sub New()
		End Sub

		''' <summary>
		''' Constructor
		''' </summary>
		''' <param name="name">component name</param>
		Public Sub New(name As String)
			MyBase.New(name)
		End Sub

		''' <summary>
		''' Constructor for deserialization
		''' </summary>
		''' <param name="info">serialization info</param>
		''' <param name="context">streaming context</param>
		Protected Sub New(info As SerializationInfo, context As StreamingContext)
			MyBase.New(info, context)
		End Sub

#End Region

#Region "Protected methods"

		''' <inheritdoc/>
		Protected Overrides Sub InitializeProperties()
			' Base properties are registered first. The names "Identifier" and "Path" must match
			' the lookups in the property getters.
			MyBase.InitializeProperties()
			AddProperty(New GenericProperty(Of IIP2RuntimeObjectIdentifier)(Me, "Identifier"))
			AddProperty(New GenericProperty(Of String)(Me, "Path"))
			Save()
		End Sub

#End Region

#Region "Shared methods"

		''' <summary>
		''' Get device collection name associated to a particular runtime object type
		''' </summary>
		''' <param name="objectType">the object type</param>
		''' <returns>the device collection name associated to the parameter object type</returns>
		Private Shared Function GetObjectTypeDeviceCollectionName(objectType As IP2RuntimeObjectType) As String
			Dim resultingCollectionName As String = String.Empty
			Dim resolvedNameExists As Boolean

			' The lookup and the Add happen under one lock. Two threads resolving the same type
			' cannot both reach Add, which would throw on a duplicate key.
			SyncLock _ResolvedObjectTypeDeviceCollectionNames
				resolvedNameExists = _ResolvedObjectTypeDeviceCollectionNames.TryGetValue(objectType, resultingCollectionName)

				If resolvedNameExists Then
					Return resultingCollectionName
				End If

				' Enum attributes are read only on the first request for a type. Later calls are
				' answered from the cache.
				Dim collectionNameAttribute As IP2DeviceCollectionNameAttribute = EnumTools.GetEnumMemberAttributes(
						Of IP2DeviceCollectionNameAttribute) _
						(GetType(IP2RuntimeObjectType), objectType).FirstOrDefault()

				' A failed lookup is not cached, so every later call for that type reads the
				' attributes again and throws again.
				If collectionNameAttribute Is Nothing Then
					Throw New ArgumentException($"'{objectType}' does not have a corresponding device collection name. ", NameOf(objectType))
				End If

				resultingCollectionName = collectionNameAttribute.Name
				_ResolvedObjectTypeDeviceCollectionNames.Add(objectType, resultingCollectionName)
			End SyncLock

			Return resultingCollectionName
		End Function

#End Region

	End Class

End Namespace
