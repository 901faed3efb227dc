' View models for ShortStack value, PID, space comfort controller and status network variable
' resources. During InitializeViewProperties each one mirrors properties of its model resource
' into view properties through AddViewModelPropertyWithReference. The numeric, Boolean and enum
' view models share a base that adds the default value, the controller specific flag and a
' read-only common network name. Each of those subclasses only states which model type gives its
' CommonResource. ResourceBlockInfo ties every view model to its block type. The status view model
' shows its COV times in seconds with frozen units and also answers ICovSubscribableObject through
' the same properties.
Imports System.ComponentModel
Imports Braretix.Gpl.Model.Configuration.Common
Imports Braretix.Gpl.Model.Shapes.Blocks.ShortStack
Imports Braretix.Network.Data
Imports Braretix.Network.Data.Units
Imports Braretix.Shared.Properties

Namespace Configuration.ShortStack.ViewModel

#Region "ShortStackObjectValueResourceViewModel"

	''' <summary>
	''' Base of the numeric, Boolean and enum value view models: the value's default, whether it
	''' is controller specific, the COV times of its common network variable and that variable's
	''' name.
	''' </summary>
	Public MustInherit Class ShortStackObjectValueResourceViewModel
		Inherits ShortStackCommonResourceUserViewModel

		''' <summary>
		''' Later code casts ModelResource to ShortStackObjectValueResource; the subclass
		''' constructors only accept subtypes of it, which keeps that cast valid.
		''' </summary>
		Public Sub New(ByVal value As ShortStackObjectValueResource)
			MyBase.New(value)
		End Sub

		''' <summary>
		''' Read-only and not bindable: its value is computed from the common resource's name and is
		''' not tied to a property of the model.
		''' </summary>
		<Category("General")>
		<DisplayName("Common network name")>
		<[ReadOnly](True)>
		<BindableProperty(False)>
		Public Overrides ReadOnly Property CommonNetworkName As GenericProperty(Of String)
			Get
				Return DirectCast(Properties("CommonNetworkName"), GenericProperty(Of String))
			End Get
		End Property

		<Category("General")>
		<DisplayName("Default value")>
		Public ReadOnly Property DefaultValue As GenericProperty(Of Single)
			Get
				Return DirectCast(Properties("DefaultValue"), GenericProperty(Of Single))
			End Get
		End Property

		<Category("General")>
		<DisplayName("Controller specific")>
		Public ReadOnly Property ControllerSpecific As GenericProperty(Of Boolean)
			Get
				Return DirectCast(Properties("ControllerSpecific"), GenericProperty(Of Boolean))
			End Get
		End Property

		Public Overrides Function GetNetworkObjectName() As String
			' The model resource must implement ICommonResourceAssociation, or the DirectCast
			' throws InvalidCastException. InitializeViewProperties calls this to fill
			' CommonNetworkName.
			Return DirectCast(ModelResource, ICommonResourceAssociation).GetCommonResourceName()
		End Function

		Protected Overrides Sub InitializeViewProperties()
			MyBase.InitializeViewProperties()

			Dim model As ShortStackObjectValueResource = DirectCast(ModelResource, ShortStackObjectValueResource)
			' Each call pairs a model property with a view property of the same value type, Single
			' for the default value and Boolean for the controller specific flag.
			AddViewModelPropertyWithReference(model.DefaultValue, New GenericProperty(Of Single)(Me, "DefaultValue"))
			AddViewModelPropertyWithReference(model.ControllerSpecific, New GenericProperty(Of Boolean)(Me, "ControllerSpecific"))
			' Nothing as the reference means no model property stands behind this one. It holds
			' the name GetNetworkObjectName returns at this moment.
			AddViewModelPropertyWithReference(Nothing, New GenericProperty(Of String)(Me, "CommonNetworkName", GetNetworkObjectName()))
			' The LonWorks properties are added after the general ones, once the model's own
			' properties are in place.
			AddLonWorksProperties()
		End Sub
	End Class

#End Region

	<ResourceBlockInfo(GetType(ShortStackNumericValue))>
	Public Class ShortStackNumericValueResourceViewModel
		Inherits ShortStackObjectValueResourceViewModel

		Public Sub New(ByVal value As ShortStackNumericValueResource)
			MyBase.New(value)
		End Sub

		Public Overrides ReadOnly Property CommonResource As ShortStackResource
			Get
				' Only the cast differs between the three value view models. It holds because the
				' constructor accepts only ShortStackNumericValueResource.
				Return DirectCast(ModelResource, ShortStackNumericValueResource).GetCommonResource()
			End Get
		End Property
	End Class

	<ResourceBlockInfo(GetType(ShortStackBooleanValue))>
	Public Class ShortStackBooleanValueResourceViewModel
		Inherits ShortStackObjectValueResourceViewModel

		Public Sub New(ByVal value As ShortStackBooleanValueResource)
			MyBase.New(value)
		End Sub

		Public Overrides ReadOnly Property CommonResource As ShortStackResource
			Get
				Return DirectCast(ModelResource, ShortStackBooleanValueResource).GetCommonResource()
			End Get
		End Property
	End Class

	<ResourceBlockInfo(GetType(ShortStackEnumValue))>
	Public Class ShortStackEnumValueResourceViewModel
		Inherits ShortStackObjectValueResourceViewModel

		Public Sub New(ByVal value As ShortStackEnumValueResource)
			MyBase.New(value)
		End Sub

		Public Overrides ReadOnly Property CommonResource As ShortStackResource
			Get
				Return DirectCast(ModelResource, ShortStackEnumValueResource).GetCommonResource()
			End Get
		End Property
	End Class

	''' <summary>
	''' The PID loop shows the LonWorks properties of its network variables.
	''' </summary>
	<ResourceBlockInfo(GetType(ShortStackPidLoop))>
	Public Class ShortStackPidResourceViewModel
		Inherits ShortStackResourceViewModel

		Public Sub New(ByVal value As ShortStackPidResource)
			MyBase.New(value)
		End Sub

		Protected Overrides Sub InitializeViewProperties()
			' The PID loop adds no properties of its own, only the LonWorks set after the base
			' properties.
			MyBase.InitializeViewProperties()
			AddLonWorksProperties()
		End Sub
	End Class

	''' <summary>
	''' The space comfort controller's COV properties are named after its resource properties
	''' (SpaceTempOutputCovPeriod, UnitStatusOutputCovMinSendTime, ...).
	''' </summary>
	<ResourceBlockInfo(GetType(ShortStackSpaceComfortController))>
	Public Class ShortStackSpaceComfortControllerResourceViewModel
		Inherits ShortStackResourceViewModel

		Public Sub New(ByVal value As ShortStackSpaceComfortControllerResource)
			MyBase.New(value)
		End Sub

		Protected Overrides Sub InitializeViewProperties()
			' Same pattern as the PID view model: the base properties first, then the LonWorks
			' properties.
			MyBase.InitializeViewProperties()
			AddLonWorksProperties()
		End Sub
	End Class

	''' <summary>
	''' The common status network variable: its COV times and its network name.
	''' </summary>
	<ResourceBlockInfo(GetType(ShortStackNetworkVariableOutput))>
	Public Class ShortStackNetworkVariableStatusResourceViewModel
		Inherits ShortStackCommonResourceViewModel
		Implements ICovSubscribableObject

		Public Sub New(ByVal value As ShortStackNetworkVariableStatusResource)
			MyBase.New(value)
		End Sub

		<Category("LonWorks Properties")>
		<DisplayName("COV min send time")>
		<DefaultValue(0)>
		<Range(0.0, 6553.5)>
		Public ReadOnly Property CovMinSendTime() As PropertyWithUnits(Of Single)
			Get
				Return CType(Me.Properties("CovMinSendTime"), PropertyWithUnits(Of Single))
			End Get
		End Property

		<Category("LonWorks Properties")>
		<DisplayName("COV max send time")>
		<DefaultValue(300)>
		<Range(0.0, 6553.5)>
		Public ReadOnly Property CovPeriod() As PropertyWithUnits(Of Single)
			Get
				Return CType(Me.Properties("CovPeriod"), PropertyWithUnits(Of Single))
			End Get
		End Property

		Private ReadOnly Property ICovSubscribableObject_CovMinSendTime() As ObjectProperty Implements ICovSubscribableObject.CovMinSendTime
			Get
				' Returns Nothing when the entry was never added, so interface callers get no
				' lookup on a missing name. The public CovMinSendTime indexes Properties directly
				' instead.
				Return If(Me.Properties.Contains("CovMinSendTime"), Me.Properties("CovMinSendTime"), Nothing)
			End Get
		End Property

		Private ReadOnly Property ICovSubscribableObject_CovPeriod() As ObjectProperty Implements ICovSubscribableObject.CovPeriod
			Get
				Return If(Me.Properties.Contains("CovPeriod"), Me.Properties("CovPeriod"), Nothing)
			End Get
		End Property

		<Category("General")>
		<DisplayName("Network name")>
		Public ReadOnly Property NetworkName() As GenericProperty(Of String)
			Get
				Return DirectCast(Me.Properties("NetworkName"), GenericProperty(Of String))
			End Get
		End Property

		Protected Overrides Sub InitializeViewProperties()
			MyBase.InitializeViewProperties()
			Dim resource As ShortStackNetworkVariableStatusResource = CType(Me.ModelResource, ShortStackNetworkVariableStatusResource)

			' Both COV times are shown in seconds and mirror the model's CovMinSendTime and
			' CovPeriod.
			Me.AddViewModelPropertyWithReference(resource.CovMinSendTime, New PropertyWithUnits(Of Single)(Me, "CovMinSendTime", EngineeringUnits.Seconds))
			Me.AddViewModelPropertyWithReference(resource.CovPeriod, New PropertyWithUnits(Of Single)(Me, "CovPeriod", EngineeringUnits.Seconds))
			' Unlike the value view models' CommonNetworkName, this name is bound to the model's
			' NetworkName property.
			Me.AddViewModelPropertyWithReference(resource.NetworkName, New GenericProperty(Of String)(Me, "NetworkName"))

			' Must follow the two additions above, since the CovMinSendTime and CovPeriod getters
			' cast entries that exist only after them; the frozen units keep both times in
			' seconds.
			Me.CovMinSendTime.FreezeUnits = True
			Me.CovPeriod.FreezeUnits = True
		End Sub
	End Class

End Namespace
