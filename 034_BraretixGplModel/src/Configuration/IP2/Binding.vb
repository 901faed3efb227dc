Imports Braretix.Gpl.Model.Configuration.IP2
Imports Braretix.Gpl.Model.Platforms.IP2.DeviceTemplates
Imports Braretix.Shared.Identity
Imports Braretix.Shared.ObjectRead.Json
Imports Braretix.Shared.ObjectWrite.Json
Imports Braretix.Shared.Properties
Imports Braretix.Shared.Serialization
Imports System.Runtime.Serialization

Namespace Configuration.IP2
	''' <summary>
	''' Binding component
	''' </summary>
	<Serializable()> _
	<ObjectJsonWriter(GetType(BindingJsonWriter))> _
	<ObjectJsonReader(GetType(BindingJsonReader))> _
	Public MustInherit Class Binding
		Inherits Component
		Implements IIdentityKeyAware
		Implements IComponentFormatParameterProvider

#Region "Fields"

		''' <summary>
		''' Guid of element owning the binding
		''' </summary>
		<[Shared].Serialization.XmlElementName("OwnerGuid")> _
		Private m_OwnerGuid As String

#End Region

#Region "Methods"

		''' <summary>
		''' Create new binding instance
		''' </summary>
		''' <returns>a new binding instance</returns>
		Protected MustOverride Function CreateInstance() As Binding

#End Region

#Region "Properties"

		''' <summary>
		''' Map used to resolve the format parameters of binding elements
		''' </summary>
		''' <returns>Dictionary with format parameters</returns>
		Public ReadOnly Property FormatParameters As Dictionary(Of String, ComponentFormatParameter) Implements IComponentFormatParameterProvider.FormatParameters
			Get
				' bindingId is the binding's collection key. Until a key is assigned, Id holds its
				' default empty string.
				Return New Dictionary(Of String, ComponentFormatParameter) From {
						{"bindingId", New ComponentFormatParameter(Me.Id.Value)}
				}
			End Get
		End Property

		''' <summary>
		''' Guid of element owning the binding. This is used in conjunction with IBindingOwner interface
		''' to identify bindings that are associated to an element.
		''' </summary>
		Protected ReadOnly Property OwnerGuid As String
			Get
				' The owner guid is set only by the owner constructors. Bindings are matched to
				' owners through this value in IsOwnedBy.
				Return m_OwnerGuid
			End Get
		End Property

		''' <summary>
		''' Key used to identify binding within the bindings collection
		''' </summary>
		Private ReadOnly Property IIdentityKeyAware_Key As String Implements IIdentityKeyAware.Key
			Get
				' The collection key and the Id property are the same value. SetKey writes the
				' generated key into Id.
				Return Me.Id.Value
			End Get
		End Property

		''' <summary>
		''' Unique monotonically increasing identifier of the binding.
		''' </summary>
		<ReadOnlyProperty(True)>
		Public ReadOnly Property Id As GenericProperty(Of String)
			Get
				Return DirectCast(Properties("Id"), GenericProperty(Of String))
			End Get
		End Property

		''' <summary>
		''' Identification of element A
		''' </summary>
		Public Overridable ReadOnly Property ElementA As GenericProperty(Of String)
			Get
				Return DirectCast(Properties("ElementA"), GenericProperty(Of String))
			End Get
		End Property

		''' <summary>
		''' Identification of element B
		''' </summary>
		Public Overridable ReadOnly Property ElementB As GenericProperty(Of String)
			Get
				Return DirectCast(Properties("ElementB"), GenericProperty(Of String))
			End Get
		End Property

		''' <summary>
		''' Binding initialization direction. The possible values are:
		''' <list type="bullet">
		''' <item><term>AToB</term><description>Initialize property of element B with value from property of element A</description></item>
		''' <item><term>BToA</term><description>Initialize property of element A with value from property of element B</description></item>
		''' </list>
		''' </summary>
		<System.ComponentModel.DefaultValue(BindingSynchronizationDirection.FromAToB)>
		Public Overridable ReadOnly Property InitDirection As GenericProperty(Of BindingSynchronizationDirection)
			Get
				Return DirectCast(Properties("InitDirection"), GenericProperty(Of BindingSynchronizationDirection))
			End Get
		End Property

		''' <summary>
		''' Binding direction from element A to element B. Possible values are:
		''' <list type="bullet">
		''' <item><term>None</term><description>Binding does not treat A to B update request</description></item>
		''' <item><term>Immediate</term><description>Immediately propagate A to B changes.</description></item>
		''' <item><term>Delayed</term><description>Delay establishing binding and do not synchronize changes with current value until binding is initialized.</description></item>
		''' </list>
		''' </summary>
		Public Overridable ReadOnly Property SyncAToB As GenericProperty(Of BindingSynchronization)
			Get
				Return DirectCast(Properties("SyncAToB"), GenericProperty(Of BindingSynchronization))
			End Get
		End Property

		''' <summary>
		''' Binding direction from element B to element A. Possible values are:
		''' <list type="bullet">
		''' <item><term>None</term><description>Binding does not treat B to A update request</description></item>
		''' <item><term>Immediate</term><description>Immediately propagate B to A changes.</description></item>
		''' <item><term>Delayed</term><description>Delay establishing binding and do not synchronize changes with current value until binding is initialized.</description></item>
		''' </list>
		''' </summary>
		Public Overridable ReadOnly Property SyncBToA As GenericProperty(Of BindingSynchronization)
			Get
				Return DirectCast(Properties("SyncBToA"), GenericProperty(Of BindingSynchronization))
			End Get
		End Property

#End Region

#Region "Public Methods"

		''' <summary>
		''' Constructor
		''' </summary>
		''' <param name="owner">binding owner</param>
		Public Sub New(owner As IBindingOwner)
			' A binding created from an owner alone has an empty name.
			Me.New(owner, String.Empty)
		End Sub

		''' <summary>
		''' Constructor
		''' </summary>
		''' <param name="owner">binding owner</param>
		''' <param name="name">control element name</param>
		Public Sub New(owner As IBindingOwner, name As String)
			' owner must not be Nothing. Its Guid is read once here, so a later change to the
			' owner's Guid does not follow the binding.
			Me.New(owner.Guid, name)
		End Sub

		''' <summary>
		''' Constructor
		''' </summary>
		''' <param name="ownerGuid">binding owner guid</param>
		''' <param name="name">control element name</param>
		Protected Sub New(ownerGuid As String, name As String)
			MyBase.New(name)
			' The owner guid is stored after the base constructor has run.
			m_OwnerGuid = ownerGuid
		End Sub

		''' <summary>
		''' Constructor for deserialization
		''' </summary>
		''' <param name="info">serialized object info</param>
		''' <param name="context">context</param>
		Public Sub New(info As SerializationInfo, context As StreamingContext)
			MyBase.New(info, context)
		End Sub

		''' <inheritdoc/>
		Public Overrides Function Clone() As Component
			' The concrete subclass creates the new instance, so a clone has the same runtime type
			' as this binding. Everything else is left to CopyTo. The owner guid is a plain field,
			' not one of the registered properties.
			Dim instance As Binding = CreateInstance()

			CopyTo(instance)
			Return instance
		End Function

		''' <inheritdoc/>
		Protected Overrides Sub InitializeProperties()
			MyBase.InitializeProperties()
			' Id and both element identifications start as empty strings. These names must match
			' the lookups in the property getters.
			AddProperty(New GenericProperty(Of String)(Me, "Id", String.Empty))
			AddProperty(New GenericProperty(Of String)(Me, "ElementA", String.Empty))
			AddProperty(New GenericProperty(Of String)(Me, "ElementB", String.Empty))
			AddProperty(New GenericProperty(Of BindingSynchronizationDirection)(Me, "InitDirection"))
			AddProperty(New GenericProperty(Of BindingSynchronization)(Me, "SyncAToB"))
			AddProperty(New GenericProperty(Of BindingSynchronization)(Me, "SyncBToA"))
			' This must follow the AddProperty for Id, because the Id getter looks the property up
			' by name.
			DirectCast(Me.Id, ObjectProperty).KeepDefaultOnClone = True
			Save()
		End Sub

		''' <summary>
		''' Set key. This method calls FastSetValue to avoid property set value validation in order to
		''' assign key with associated value in collection container
		''' </summary>
		''' <param name="key">The key which has been generated for the object.</param>
		Private Sub IIdentityKeyAware_SetKey(key As String) Implements IIdentityKeyAware.SetKey
			' Id is marked read-only for editing, and this is where the collection writes the
			' generated key into it.
			Me.Id.FastSetValue(key)
		End Sub

		''' <summary>
		''' Indicates whether this binding is owned by <paramref name="owner"/>
		''' </summary>
		''' <param name="owner">the owner to evaluate</param>
		Public Function IsOwnedBy(owner As IBindingOwner) As Boolean
			' String.Equals here is ordinal and case-sensitive. Two Nothing guids count as equal.
			' A Nothing owner throws.
			Return String.Equals(Me.OwnerGuid, owner.Guid)
		End Function

#End Region

	End Class

End Namespace
