' Builds the editor view models for ShortStack resources: shared "common" resources, the objects
' that use them, and constant resources. A common resource view model keeps a list of user view
' models. Each user adds itself to that list after its own initialization and removes itself in
' Dispose, and the common model resource is deleted once the list is empty. The common and
' constant classes register view properties against model properties by string key in
' InitializeViewProperties, and the typed getters later fetch them with those same keys. The
' getters therefore only work after initialization has run.
Imports System.Drawing
Imports System.ComponentModel
Imports Braretix.Network.Data
Imports Braretix.Network.Data.Units
Imports Braretix.Gpl.Model.Configuration.Common
Imports Braretix.Gpl.Model.Configuration.Common.ViewModel
Imports Braretix.Gpl.Model.Shapes.Blocks.ShortStack
Imports Braretix.Shared.Properties
Imports Braretix.Shared.Runtime

Namespace Configuration.ShortStack.ViewModel

#Region "ShortStackCommonResourceViewModel"

	''' <summary>
	''' Counts the view models that use one shared model resource. When the last registered user
	''' leaves, the underlying model resource is deleted.
	''' </summary>
	Public Class ShortStackCommonResourceViewModel
		Inherits ShortStackResourceViewModel

		Public Sub New(ByVal owner As ShortStackResource)
			MyBase.New(owner)
		End Sub

#Region "Properties"

		''' <summary>
		''' Created on first access, so the Users property never returns Nothing and callers need no
		''' null check.
		''' </summary>
		Private m_Users As List(Of ComponentViewModel)
		Public ReadOnly Property Users() As List(Of ComponentViewModel)
			Get
				If m_Users Is Nothing Then
					m_Users = New List(Of ComponentViewModel)
				End If
				Return m_Users
			End Get
		End Property

#End Region

#Region "Methods"

		Protected Overrides Sub InitializeViewProperties()
			MyBase.InitializeViewProperties()
		End Sub

		Protected Overrides Sub ReinitializeViewProperties()
			MyBase.ReinitializeViewProperties()
		End Sub

		Protected Overrides Sub OnReinitializeViewProperties()
			MyBase.OnReinitializeViewProperties()

		End Sub

		''' <summary>
		''' Contains uses the list's equality test, so registering the same user twice is a no-op.
		''' The count then reflects distinct users, which is what the deletion check in
		''' UnregisterCommonResourceUser relies on.
		''' </summary>
		Public Sub RegisterCommonResourceUser(ByVal user As ComponentViewModel)
			' We wand to add it to the list only if it is not already a user
			If Users.Contains(user) = False Then
				Users.Add(user)
			End If
		End Sub

		''' <summary>
		''' The count check runs whether or not the user was found. An unregister call on a resource
		''' that has no users therefore also deletes it.
		''' </summary>
		Public Sub UnregisterCommonResourceUser(ByVal user As ComponentViewModel)
			' We remove it...
			If Users.Contains(user) Then
				Users.Remove(user)
			End If
			' ... and if there is no more user, we may delete the resource.
			If Users.Count = 0 Then
				' Example: with two registered users, the first unregister leaves a count of 1 and
				' nothing is deleted; the second drops it to 0 and the model resource is deleted.
				Me.ModelResource.Delete()
			End If
		End Sub

#End Region

	End Class

#End Region

#Region "ShortStackCommonResourceUserViewModel"

	''' <summary>
	''' Base for view models that use a shared resource. Derived classes supply the shared model
	''' resource and the view property holding its network name; this class uses them to register
	''' with the shared resource and to refresh that name.
	''' </summary>
	Public MustInherit Class ShortStackCommonResourceUserViewModel
		Inherits ShortStackResourceViewModel

		Public Sub New(ByVal owner As ShortStackResource)
			MyBase.New(owner)
		End Sub

#Region "Properties"

		Public MustOverride ReadOnly Property CommonNetworkName() As GenericProperty(Of String)
		Public MustOverride ReadOnly Property CommonResource() As ShortStackResource

#End Region

#Region "Methods"

		Public MustOverride Function GetNetworkObjectName() As String

		''' <summary>
		''' Registration happens after the base has initialized, so this user is counted by the
		''' shared resource's view model for as long as it lives. The Dispose override reverses it.
		''' </summary>
		Protected Overrides Sub InitializeViewProperties()
			MyBase.InitializeViewProperties()

			' We need to register ourself as a user of the CimmonResource that is associated
			Dim cvm As ShortStackCommonResourceViewModel = Me.ViewModelManager.GetViewModelObject(Me.CommonResource, True)
			' If no view model comes back for the common resource, this user is simply not
			' counted, and its later Dispose cannot trigger deletion either.
			If cvm IsNot Nothing Then
				cvm.RegisterCommonResourceUser(Me)
			End If
		End Sub

		Protected Overrides Sub ReinitializeViewProperties()
			MyBase.ReinitializeViewProperties()
		End Sub

		Protected Overrides Sub OnReinitializeViewProperties()
			MyBase.OnReinitializeViewProperties()

		End Sub

		''' <summary>
		''' The lookup here passes False where initialization passed True. Unregistering runs before
		''' MyBase.Dispose, so it happens while the base disposal has not yet run.
		''' </summary>
		Protected Overrides Sub Dispose(ByVal disposing As Boolean)
			' We need to unregister ourself from the CimmonResource that is associated
			Dim cvm As ShortStackCommonResourceViewModel = Me.ViewModelManager.GetViewModelObject(Me.CommonResource, False)
			' When the lookup returns Nothing, nothing is unregistered and the shared resource is
			' left in place.
			If cvm IsNot Nothing Then
				cvm.UnregisterCommonResourceUser(Me)
			End If

			MyBase.Dispose(disposing)
		End Sub

		''' <summary>
		''' Only an "Index" change is handled, and only when the new index is below the platform's
		''' maximum count for this resource type. Example: with a maximum of 8, index 7 refreshes
		''' the name but index 8 does not.
		''' </summary>
		Protected Overrides Sub OnModelResourcePropertyChanged(ByVal sender As Object, ByVal e As System.ComponentModel.PropertyChangedEventArgs)
			' Let the base do his work
			MyBase.OnModelResourcePropertyChanged(sender, e)

			' Check if the index property is modified
			If e.PropertyName.Equals("Index") AndAlso Me.ModelResource.Index < Me.ModelResource.Project.DevicePlatform.GetMaximumNumberOfResource(Me.ModelResource.GetType()) Then
				' yes, we update the object name accordingly.
				' Then update the network name
				Dim ica As ICommonResourceAssociation = TryCast(Me.ModelResource, ICommonResourceAssociation)
				' Only model resources that implement ICommonResourceAssociation can supply a
				' common name; for any other type the name is left unchanged.
				If ica IsNot Nothing Then
					' The value is written with FastSetValue, and the change is then raised
					' explicitly through NotifyValueChanged so the displayed network name
					' refreshes.
					Me.CommonNetworkName.FastSetValue(ica.GetCommonResourceName)
					Me.CommonNetworkName.NotifyValueChanged(Me.CommonNetworkName, Nothing)
				End If
			End If
		End Sub

#End Region

	End Class

#End Region

#Region "ShortStackSmartVueInputObjectPropertyViewModel"

	''' <summary>
	''' Wraps a StringProperty and passes both the property and its current Value to the base. It
	''' adds one editable "ObjectName" view property limited to 32 characters.
	''' </summary>
	Public Class ShortStackSmartVueInputObjectPropertyViewModel
		Inherits ResourcePropertyViewModel

		Public Sub New(ByVal value As StringProperty)
			MyBase.New(value, value.Value)
		End Sub

#Region "Properties"

		<Category("General")> _
		<DisplayName("Object name")> _
		<MaxLength(32)> _
		Public ReadOnly Property ObjectName() As GenericProperty(Of String)
			Get
				' This key must match the name registered in InitializeViewProperties; the getter
				' only works after that registration has run.
				Return Me.Properties("ObjectName")
			End Get
		End Property

#End Region

#Region "Methods"

		Protected Overrides Sub InitializeViewProperties()
			MyBase.InitializeViewProperties()

			' The view property is tied to the model object itself, so edits to "ObjectName" go to
			' that object.
			Me.AddViewModelPropertyWithReference(Me.ModelObject, New GenericProperty(Of String)(Me, "ObjectName"))
		End Sub

		Public Overrides Function GetImage() As System.Drawing.Image
			' Looks up the "SmartSensorInput" image in the "BlockImages" store and hands it, with
			' "SpaceTemp", to the base GetImage overload. Assigning to the function name returns
			' that result.
			GetImage = GetImage(CType(ResourceObjectStore.GetResourceObject("SmartSensorInput", "BlockImages", My.Resources.BlockImages.ResourceManager), Image), "SpaceTemp")
		End Function

#End Region

	End Class

#End Region

#Region "CommonResources ViewModel"

	''' <summary>
	''' Common boolean value resource as edited in the property grid. It exposes COV min and max
	''' send times in seconds and a read-only network name, and offers the two COV properties
	''' through ICovSubscribableObject.
	''' </summary>
	<ResourceBlockInfo(GetType(ShortStackNetworkVariableOutput))> _
	Public Class ShortStackBooleanValueCommonResourceViewModel
		Inherits ShortStackCommonResourceViewModel
		Implements Common.ICovSubscribableObject

		Public Sub New(ByVal value As ShortStackBooleanValueCommonResource)
			MyBase.New(value)
		End Sub

#Region "Properties"

		''' <summary>
		''' Edited in seconds within 0 to 6553.5, with a default of 0.
		''' </summary>
		<Category("LonWorks Properties")> _
		<DisplayName("COV min send time")> _
		<DefaultValue(0)> _
		<Range(0.0, 6553.5)> _
		Public ReadOnly Property CovMinSendTime() As PropertyWithUnits(Of Single)
			Get
				Return CType(Me.Properties("CovMinSendTime"), PropertyWithUnits(Of Single))
			End Get
		End Property

		''' <summary>
		''' Shown as "COV max send time" but stored under the "CovPeriod" key, with a default of 300
		''' seconds.
		''' </summary>
		<Category("LonWorks Properties")> _
		<DisplayName("COV max send time")> _
		<DefaultValue(300)> _
		<Range(0.0, 6553.5)> _
		Public ReadOnly Property CovPeriod() As PropertyWithUnits(Of Single)
			Get
				Return CType(Me.Properties("CovPeriod"), PropertyWithUnits(Of Single))
			End Get
		End Property

		''' <summary>
		''' Unlike the public getter, this returns Nothing instead of failing when the property has
		''' not been registered yet, for example before InitializeViewProperties has run.
		''' </summary>
		Private ReadOnly Property ICovSubscribableObject_CovMinSendTime() As ObjectProperty Implements Common.ICovSubscribableObject.CovMinSendTime
			Get
				If Me.Properties.Contains("CovMinSendTime") Then
					Return Me.Properties("CovMinSendTime")
				End If
				Return Nothing
			End Get
		End Property

		Private ReadOnly Property ICovSubscribableObject_CovPeriod() As ObjectProperty Implements Common.ICovSubscribableObject.CovPeriod
			Get
				If Me.Properties.Contains("CovPeriod") Then
					Return Me.Properties("CovPeriod")
				End If
				Return Nothing
			End Get
		End Property

		''' <summary>
		''' Read-only and not bindable. Its value is set once at initialization and has no model
		''' reference, so later model changes do not update it here.
		''' </summary>
		<Category("General")> _
		<DisplayName("Network name")> _
		<[ReadOnly](True)> _
		<BindableProperty(False)> _
		Public ReadOnly Property NetworkName() As GenericProperty(Of String)
			Get
				Return Me.Properties("NetworkName")
			End Get
		End Property

#End Region

#Region "Methods"

		Protected Overrides Sub InitializeViewProperties()
			MyBase.InitializeViewProperties()
			Dim resource As ShortStackBooleanValueCommonResource = Me.ModelResource

			' Both COV times are tied to the model properties and shown in seconds.
			Me.AddViewModelPropertyWithReference(resource.CovMinSendTime, New PropertyWithUnits(Of Single)(Me, "CovMinSendTime", EngineeringUnits.Seconds))
			Me.AddViewModelPropertyWithReference(resource.CovPeriod, New PropertyWithUnits(Of Single)(Me, "CovPeriod", EngineeringUnits.Seconds))

			' Nothing is passed as the model reference, so this property is a fixed display value
			' taken from GetCommonVariableName at this moment.
			Me.AddViewModelPropertyWithReference(Nothing, New GenericProperty(Of String)(Me, "NetworkName", resource.GetCommonVariableName()))

			' The unit freeze has to come after registration, because the typed getters look the
			' properties up by key and only find them once they have been added.
			Me.CovMinSendTime.FreezeUnits = True
			Me.CovPeriod.FreezeUnits = True

		End Sub

#End Region

	End Class

	''' <summary>
	''' Numeric counterpart of the boolean common resource view model, with the same COV properties
	''' and network name.
	''' </summary>
	<ResourceBlockInfo(GetType(ShortStackNetworkVariableOutput))> _
	Public Class ShortStackNumericValueCommonResourceViewModel
		Inherits ShortStackCommonResourceViewModel
		Implements Common.ICovSubscribableObject

		Public Sub New(ByVal value As ShortStackNumericValueCommonResource)
			MyBase.New(value)
		End Sub

#Region "Properties"

		<Category("LonWorks Properties")> _
		<DisplayName("COV min send time")> _
		<DefaultValue(0)> _
		<Range(0.0, 6553.5)> _
		Public ReadOnly Property CovMinSendTime() As PropertyWithUnits(Of Single)
			Get
				Return CType(Me.Properties("CovMinSendTime"), PropertyWithUnits(Of Single))
			End Get
		End Property

		<Category("LonWorks Properties")> _
		<DisplayName("COV max send time")> _
		<DefaultValue(300)> _
		<Range(0.0, 6553.5)> _
		Public ReadOnly Property CovPeriod() As PropertyWithUnits(Of Single)
			Get
				Return CType(Me.Properties("CovPeriod"), PropertyWithUnits(Of Single))
			End Get
		End Property

		Private ReadOnly Property ICovSubscribableObject_CovMinSendTime() As ObjectProperty Implements Common.ICovSubscribableObject.CovMinSendTime
			Get
				If Me.Properties.Contains("CovMinSendTime") Then
					Return Me.Properties("CovMinSendTime")
				End If
				Return Nothing
			End Get
		End Property

		Private ReadOnly Property ICovSubscribableObject_CovPeriod() As ObjectProperty Implements Common.ICovSubscribableObject.CovPeriod
			Get
				If Me.Properties.Contains("CovPeriod") Then
					Return Me.Properties("CovPeriod")
				End If
				Return Nothing
			End Get
		End Property

		<Category("General")> _
		<DisplayName("Network name")> _
		<[ReadOnly](True)> _
		<BindableProperty(False)> _
		Public ReadOnly Property NetworkName() As GenericProperty(Of String)
			Get
				Return Me.Properties("NetworkName")
			End Get
		End Property

#End Region

#Region "Methods"

		Protected Overrides Sub InitializeViewProperties()
			MyBase.InitializeViewProperties()
			' CType raises an InvalidCastException if the model resource is not a numeric common
			' resource.
			Dim resource As ShortStackNumericValueCommonResource = CType(Me.ModelResource, ShortStackNumericValueCommonResource)

			Me.AddViewModelPropertyWithReference(resource.CovMinSendTime, New PropertyWithUnits(Of Single)(Me, "CovMinSendTime", EngineeringUnits.Seconds))
			Me.AddViewModelPropertyWithReference(resource.CovPeriod, New PropertyWithUnits(Of Single)(Me, "CovPeriod", EngineeringUnits.Seconds))

			Me.AddViewModelPropertyWithReference(Nothing, New GenericProperty(Of String)(Me, "NetworkName", resource.GetCommonVariableName()))

			Me.CovMinSendTime.FreezeUnits = True
			Me.CovPeriod.FreezeUnits = True
		End Sub

#End Region

	End Class

	''' <summary>
	''' Common hardware output resource view model, with the same COV and network-name layout as the
	''' other common resources.
	''' </summary>
	<ResourceBlockInfo(GetType(ShortStackNetworkVariableOutput))> _
	Public Class ShortStackHardwareOutputCommonResourceViewModel
		Inherits ShortStackCommonResourceViewModel
		Implements Common.ICovSubscribableObject

		Public Sub New(ByVal value As ShortStackHardwareOutputCommonResource)
			MyBase.New(value)
		End Sub

#Region "Properties"

		<Category("LonWorks Properties")> _
		<DisplayName("COV min send time")> _
		<DefaultValue(0)> _
		<Range(0.0, 6553.5)> _
		Public ReadOnly Property CovMinSendTime() As PropertyWithUnits(Of Single)
			Get
				Return CType(Me.Properties("CovMinSendTime"), PropertyWithUnits(Of Single))
			End Get
		End Property

		<Category("LonWorks Properties")> _
		<DisplayName("COV max send time")> _
		<DefaultValue(300)> _
		<Range(0.0, 6553.5)> _
		Public ReadOnly Property CovPeriod() As PropertyWithUnits(Of Single)
			Get
				Return CType(Me.Properties("CovPeriod"), PropertyWithUnits(Of Single))
			End Get
		End Property

		Private ReadOnly Property ICovSubscribableObject_CovMinSendTime() As ObjectProperty Implements Common.ICovSubscribableObject.CovMinSendTime
			Get
				If Me.Properties.Contains("CovMinSendTime") Then
					Return Me.Properties("CovMinSendTime")
				End If
				Return Nothing
			End Get
		End Property

		Private ReadOnly Property ICovSubscribableObject_CovPeriod() As ObjectProperty Implements Common.ICovSubscribableObject.CovPeriod
			Get
				If Me.Properties.Contains("CovPeriod") Then
					Return Me.Properties("CovPeriod")
				End If
				Return Nothing
			End Get
		End Property

		<Category("General")> _
		<DisplayName("Network name")> _
		<[ReadOnly](True)> _
		<BindableProperty(False)> _
		Public ReadOnly Property NetworkName() As GenericProperty(Of String)
			Get
				Return Me.Properties("NetworkName")
			End Get
		End Property

#End Region

#Region "Methods"

		Protected Overrides Sub InitializeViewProperties()
			MyBase.InitializeViewProperties()
			' The explicit cast fixes the model type that this view model can wrap.
			Dim resource As ShortStackHardwareOutputCommonResource = CType(Me.ModelResource, ShortStackHardwareOutputCommonResource)

			Me.AddViewModelPropertyWithReference(resource.CovMinSendTime, New PropertyWithUnits(Of Single)(Me, "CovMinSendTime", EngineeringUnits.Seconds))
			Me.AddViewModelPropertyWithReference(resource.CovPeriod, New PropertyWithUnits(Of Single)(Me, "CovPeriod", EngineeringUnits.Seconds))
			Me.AddViewModelPropertyWithReference(Nothing, New GenericProperty(Of String)(Me, "NetworkName", resource.GetCommonVariableName()))

			Me.CovMinSendTime.FreezeUnits = True
			Me.CovPeriod.FreezeUnits = True
		End Sub

#End Region

	End Class

	''' <summary>
	''' Common hardware input resource view model, with the same COV and network-name layout as the
	''' other common resources.
	''' </summary>
	<ResourceBlockInfo(GetType(ShortStackNetworkVariableOutput))> _
	Public Class ShortStackHardwareInputCommonResourceViewModel
		Inherits ShortStackCommonResourceViewModel
		Implements Common.ICovSubscribableObject

		Public Sub New(ByVal value As ShortStackHardwareInputCommonResource)
			MyBase.New(value)
		End Sub

#Region "Properties"

		<Category("LonWorks Properties")> _
		<DisplayName("COV min send time")> _
		<DefaultValue(0)> _
		<Range(0.0, 6553.5)> _
		Public ReadOnly Property CovMinSendTime() As PropertyWithUnits(Of Single)
			Get
				Return CType(Me.Properties("CovMinSendTime"), PropertyWithUnits(Of Single))
			End Get
		End Property

		<Category("LonWorks Properties")> _
		<DisplayName("COV max send time")> _
		<DefaultValue(300)> _
		<Range(0.0, 6553.5)> _
		Public ReadOnly Property CovPeriod() As PropertyWithUnits(Of Single)
			Get
				Return CType(Me.Properties("CovPeriod"), PropertyWithUnits(Of Single))
			End Get
		End Property

		Private ReadOnly Property ICovSubscribableObject_CovMinSendTime() As ObjectProperty Implements Common.ICovSubscribableObject.CovMinSendTime
			Get
				If Me.Properties.Contains("CovMinSendTime") Then
					Return Me.Properties("CovMinSendTime")
				End If
				Return Nothing
			End Get
		End Property

		Private ReadOnly Property ICovSubscribableObject_CovPeriod() As ObjectProperty Implements Common.ICovSubscribableObject.CovPeriod
			Get
				If Me.Properties.Contains("CovPeriod") Then
					Return Me.Properties("CovPeriod")
				End If
				Return Nothing
			End Get
		End Property

		<Category("General")> _
		<DisplayName("Network name")> _
		<[ReadOnly](True)> _
		<BindableProperty(False)> _
		Public ReadOnly Property NetworkName() As GenericProperty(Of String)
			Get
				Return Me.Properties("NetworkName")
			End Get
		End Property

#End Region

#Region "Methods"

		Protected Overrides Sub InitializeViewProperties()
			MyBase.InitializeViewProperties()
			Dim resource As ShortStackHardwareInputCommonResource = CType(Me.ModelResource, ShortStackHardwareInputCommonResource)

			Me.AddViewModelPropertyWithReference(resource.CovMinSendTime, New PropertyWithUnits(Of Single)(Me, "CovMinSendTime", EngineeringUnits.Seconds))
			Me.AddViewModelPropertyWithReference(resource.CovPeriod, New PropertyWithUnits(Of Single)(Me, "CovPeriod", EngineeringUnits.Seconds))
			Me.AddViewModelPropertyWithReference(Nothing, New GenericProperty(Of String)(Me, "NetworkName", resource.GetCommonVariableName()))

			Me.CovMinSendTime.FreezeUnits = True
			Me.CovPeriod.FreezeUnits = True
		End Sub

#End Region

	End Class

#End Region

#Region "ObjectConstantResource ViewModel"

	''' <summary>
	''' Base for constant resources that expose one "InitialValue" property. Each subclass registers
	''' that property with its own value type; this base keeps its choice list in step with the
	''' resource format.
	''' </summary>
	Public MustInherit Class ShortStackObjectConstantResourceViewModel
		Inherits ShortStackResourceViewModel

		Public Sub New(ByVal value As ShortStackObjectConstantResource)
			MyBase.New(value)


		End Sub

#Region "Properties"

		<Category("LonWorks Properties")> _
		<DisplayName("Initial value")> _
		<Reportable(True, 60, "Initial Value")> _
		Public ReadOnly Property InitialValue() As ObjectProperty
			Get
				' This key is registered by the subclass, so the property exists only after the
				' subclass's InitializeViewProperties has run.
				Return Me.Properties("InitialValue")
			End Get
		End Property

#End Region

#Region "Methods"

		Protected Overrides Sub InitializeViewProperties()
			MyBase.InitializeViewProperties()
		End Sub

		Protected Overrides Sub OnModelResourcePropertyChanged(ByVal sender As Object, ByVal e As System.ComponentModel.PropertyChangedEventArgs)
			MyBase.OnModelResourcePropertyChanged(sender, e)

			' When the resource format has been changed, reassign the view value to update drop lists
			If e.PropertyName.Equals("ResourceFormat") = True Then
				' The current value is re-announced without being changed, so editors ask the enum
				' provider again for the members of the new format.
				Me.InitialValue.NotifyValueChanged(Me.InitialValue, Nothing)
			End If
		End Sub

#End Region

	End Class

	''' <summary>
	''' Boolean constant whose model stores an integer while the view shows a Boolean. The two
	''' mapping methods convert between them.
	''' </summary>
	<ResourceBlockInfo(GetType(ShortStackBooleanConstant))> _
	Public Class ShortStackBooleanConstantResourceViewModel
		Inherits ShortStackObjectConstantResourceViewModel
		Implements ISpecialResourceFormatEdit

		Public Sub New(ByVal value As ShortStackBooleanConstantResource)
			MyBase.New(value)
		End Sub

#Region "Properties"

		''' <summary>
		''' Always True for this class.
		''' </summary>
		Public ReadOnly Property IsBooleanOnly() As Boolean Implements ISpecialResourceFormatEdit.IsBooleanOnly
			Get
				Return True
			End Get
		End Property

#End Region

#Region "Methods"

		Protected Overrides Sub InitializeViewProperties()
			MyBase.InitializeViewProperties()
			Dim resource As ShortStackBooleanConstantResource = Me.ModelResource

			' The enum provider and both mapping callbacks are named by strings and resolve to the
			' private methods below, so renaming those methods breaks the binding.
			Me.AddViewModelPropertyWithReference(resource.InitialValue, New GenericProperty(Of Boolean)(Me, "InitialValue"), _
												 New Attribute() {New CustomEnumProviderAttribute("OnQueryDefaultValueMembers", False, True)}, _
												 "OnModelValueChanged", "OnViewValueChanged")
		End Sub

		Private Function OnQueryDefaultValueMembers(ByVal prop As ObjectProperty) As List(Of PropertyEnumMember)
			' Members come from the resource's current format and the project, so they change when
			' ResourceFormat changes. This class passes True here, where the enum constant passes
			' False.
			Return ShortStackEnumHelper.GetResourceFormatPropertyEnumMembers(Me.ModelResource.ResourceFormat, Me.ViewModelManager.Project, True)
		End Function

		''' <summary>
		''' Model to view: only 1 maps to True. Any other integer, such as 0 or 2, maps to False.
		''' </summary>
		Private Sub OnModelValueChanged(ByVal viewProp As ObjectProperty, ByVal modelProp As ObjectProperty)
			' This method maps the model property value on the view property value
			viewProp.FastSetValue(CInt(modelProp.Value) = 1)
		End Sub

		''' <summary>
		''' View to model: True becomes 1 and False becomes 0. A model value of 2 therefore becomes
		''' 0 once it has passed through the view.
		''' </summary>
		Private Sub OnViewValueChanged(ByVal viewProp As ObjectProperty, ByVal modelProp As ObjectProperty)
			' This method maps the view property value on the model property value
			modelProp.FastSetValue(If(CBool(viewProp.Value), 1, 0))
		End Sub

#End Region

	End Class

	''' <summary>
	''' Enum constant whose integer initial value is picked from a list built from the resource
	''' format, with no value mapping.
	''' </summary>
	<ResourceBlockInfo(GetType(ShortStackEnumConstant))> _
	Public Class ShortStackEnumConstantResourceViewModel
		Inherits ShortStackObjectConstantResourceViewModel

		Public Sub New(ByVal value As ShortStackEnumConstantResource)
			MyBase.New(value)
		End Sub

#Region "Methods"

		Protected Overrides Sub InitializeViewProperties()
			MyBase.InitializeViewProperties()
			Dim resource As ShortStackEnumConstantResource = Me.ModelResource

			Me.AddViewModelPropertyWithReference(resource.InitialValue, New GenericProperty(Of Integer)(Me, "InitialValue"), _
												 New Attribute() {New CustomEnumProviderAttribute("OnQueryDefaultValueMembers", False, False)})
		End Sub

		''' <summary>
		''' Same member source as the boolean constant, but with False as the last argument.
		''' </summary>
		Private Function OnQueryDefaultValueMembers(ByVal prop As ObjectProperty) As List(Of PropertyEnumMember)
			Return ShortStackEnumHelper.GetResourceFormatPropertyEnumMembers(Me.ModelResource.ResourceFormat, Me.ViewModelManager.Project, False)
		End Function

#End Region

	End Class

	''' <summary>
	''' Numeric constant whose initial value is bound directly as a Double, with no choice list or
	''' mapping callbacks.
	''' </summary>
	<ResourceBlockInfo(GetType(ShortStackNumericConstant))> _
	Public Class ShortStackNumericConstantResourceViewModel
		Inherits ShortStackObjectConstantResourceViewModel

		Public Sub New(ByVal value As ShortStackNumericConstantResource)
			MyBase.New(value)
		End Sub

#Region "Methods"

		Protected Overrides Sub InitializeViewProperties()
			MyBase.InitializeViewProperties()
			Dim resource As ShortStackNumericConstantResource = Me.ModelResource

			Me.AddViewModelPropertyWithReference(resource.InitialValue, New GenericProperty(Of Double)(Me, "InitialValue"))
		End Sub

#End Region

	End Class

	''' <summary>
	''' Setpoint constant with six setpoints that share one range and one unit.
	''' </summary>
	<ResourceBlockInfo(GetType(ShortStackSetpointConstant))> _
	Public Class ShortStackSetpointConstantResourceViewModel
		Inherits ShortStackResourceViewModel

		Public Sub New(ByVal value As ShortStackSetpointConstantResource)
			MyBase.New(value)
		End Sub

#Region "Properties"

		''' <summary>
		''' None of the six getters carries a range; the shared range is attached when each property
		''' is registered in InitializeViewProperties.
		''' </summary>
		<Category("LonWorks Properties")> _
		<DisplayName("Occupied cool")> _
		Public ReadOnly Property OccupiedCool() As PropertyWithUnits(Of Double)
			Get
				Return Me.Properties("OccupiedCool")
			End Get
		End Property

		<Category("LonWorks Properties")> _
		<DisplayName("Standby cool")> _
		Public ReadOnly Property StandbyCool() As PropertyWithUnits(Of Double)
			Get
				Return Me.Properties("StandbyCool")
			End Get
		End Property

		<Category("LonWorks Properties")> _
		<DisplayName("Unoccupied cool")> _
		Public ReadOnly Property UnoccupiedCool() As PropertyWithUnits(Of Double)
			Get
				Return Me.Properties("UnoccupiedCool")
			End Get
		End Property

		<Category("LonWorks Properties")> _
		<DisplayName("Occupied heat")> _
		Public ReadOnly Property OccupiedHeat() As PropertyWithUnits(Of Double)
			Get
				Return Me.Properties("OccupiedHeat")
			End Get
		End Property

		<Category("LonWorks Properties")> _
		<DisplayName("Standby heat")> _
		Public ReadOnly Property StandbyHeat() As PropertyWithUnits(Of Double)
			Get
				Return Me.Properties("StandbyHeat")
			End Get
		End Property

		<Category("LonWorks Properties")> _
		<DisplayName("Unoccupied heat")> _
		Public ReadOnly Property UnoccupiedHeat() As PropertyWithUnits(Of Double)
			Get
				Return Me.Properties("UnoccupiedHeat")
			End Get
		End Property
#End Region

#Region "Methods"

		''' <summary>
		''' All six setpoints are registered against their model properties. They share one range
		''' and one unit, both taken from OccupiedCool.
		''' </summary>
		Protected Overrides Sub InitializeViewProperties()
			MyBase.InitializeViewProperties()
			Dim resource As ShortStackSetpointConstantResource = Me.ModelResource

			' Sepoint constant cannot take resource format.
			Dim f As Braretix.Network.Data.Lon.TypeFormatInfo = resource.Setpoint.Format


			' Limits are read in base units from OccupiedCool only and applied to all six.
			' Example: if OccupiedCool allows 10 to 35, StandbyHeat is held to 10 to 35 as well.
			Dim r As New RangeAttribute(resource.OccupiedCool.CustomLimits.MinimumBase, resource.OccupiedCool.CustomLimits.MaximumBase)
			' A single unit id read from OccupiedCool is used for every setpoint view property.
			Dim u As EngineeringUnits = CType(resource.OccupiedCool, IPropertyWithUnits).Units.Id
			Me.AddViewModelPropertyWithReference(resource.OccupiedCool, New PropertyWithUnits(Of Double)(Me, "OccupiedCool", u), New Attribute() {r})
			Me.AddViewModelPropertyWithReference(resource.StandbyCool, New PropertyWithUnits(Of Double)(Me, "StandbyCool", u), New Attribute() {r})
			Me.AddViewModelPropertyWithReference(resource.UnoccupiedCool, New PropertyWithUnits(Of Double)(Me, "UnoccupiedCool", u), New Attribute() {r})
			Me.AddViewModelPropertyWithReference(resource.OccupiedHeat, New PropertyWithUnits(Of Double)(Me, "OccupiedHeat", u), New Attribute() {r})
			Me.AddViewModelPropertyWithReference(resource.StandbyHeat, New PropertyWithUnits(Of Double)(Me, "StandbyHeat", u), New Attribute() {r})
			Me.AddViewModelPropertyWithReference(resource.UnoccupiedHeat, New PropertyWithUnits(Of Double)(Me, "UnoccupiedHeat", u), New Attribute() {r})

			' As in the other view models, units are frozen only after registration, because the
			' getters rely on the keys added above.
			Me.OccupiedCool.FreezeUnits = True
			Me.OccupiedHeat.FreezeUnits = True
			Me.UnoccupiedCool.FreezeUnits = True
			Me.UnoccupiedHeat.FreezeUnits = True
			Me.StandbyCool.FreezeUnits = True
			Me.StandbyHeat.FreezeUnits = True
		End Sub

		''' <summary>
		''' Only OccupiedCool's units are compared. When the model's unit differs from the view's
		''' (for example, the model switched units while the view still shows the old one), all
		''' properties are rebuilt so that the unit and range match again.
		''' </summary>
		Protected Overrides Sub OnModelResourceResourcePropertyChanged(ByVal sender As Object, ByVal e As ResourcePropertyChangedEventArgs)
			MyBase.OnModelResourceResourcePropertyChanged(sender, e)
			' Check if the units have been changed
			Dim resource As ShortStackSetpointConstantResource = CType(Me.ModelResource, ShortStackSetpointConstantResource)
			If CType(resource.OccupiedCool, IPropertyWithUnits).Units.Id <> Me.OccupiedCool.Units.Id Then
				' Yes, then just update the view model property units
				Me.ReinitializeViewProperties()
			End If
		End Sub

#End Region

	End Class

#End Region

End Namespace
