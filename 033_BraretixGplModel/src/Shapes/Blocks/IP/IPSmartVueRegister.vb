Imports System.Collections.Generic
Imports System.ComponentModel
Imports System.Drawing
Imports System.Runtime.Serialization
Imports Braretix.Gpl.Model.Configuration.Common
Imports Braretix.Gpl.Model.Configuration.IP
Imports Braretix.Gpl.Model.Shapes
Imports Braretix.Shared.Collections

Namespace Shapes.Blocks.IP


	''' <summary>
	''' Represents a Braretix Controls SmartVue register value.
	''' </summary>
	<Serializable(), SinglePlatformRequirement("IP"), SinglePlatformRequirement("Template:SmartVueModule"), ContextualHelp(914)>
	Public Class IPSmartVueRegister
		Inherits CollapsibleBlock
		Implements ILimitedResource

#Region "Generic overrides"
		''' <summary>
		''' Gets a <c>String</c> used for logging.
		''' </summary>
		''' <returns>The <c>String</c> name of this <see cref="Shape">block instance.</see></returns>
		Public Overrides ReadOnly Property ProgrammaticName() As String
			Get
				Dim ret As String

				If Project Is Nothing Then
					ret = "ComSensor Value"
				Else
					If Project.ResourceManager IsNot Nothing Then
						Dim scene As IPSmartVueSceneConfigurationResource
						' Looks up the scene configuration at resource index 0. The result can be
						' Nothing, which gives the numbered name.
						scene = DirectCast(Project.ResourceManager.GetResourceInfo(GetType(IPSmartVueSceneConfigurationResource), 0, True), IPSmartVueSceneConfigurationResource)
						If scene IsNot Nothing Then
							Dim reg As SmartVueRegister
							' The lookup is by the register's name, the same string the property
							' grid offers through IPSmartVueRegisterConverter.
							reg = scene.SceneManager.GetRegister(Me.Register)
							' A register in the Global section is named as global whatever the
							' block's Index is. Any other section, an unknown register name, or a
							' missing resource manager or scene falls through to the numbered name
							' below.
							If (reg IsNot Nothing) AndAlso (reg.Section = SmartVueRegisterSection.SharedRegisters) Then
								ret = "Global ComSensor Value"
								Return ret
							End If
						End If
					End If

					' Index is zero-based and the name is one-based. For example, Index 0 gives
					' "ComSensor 1 Value" and Index 2 gives "ComSensor 3 Value".
					ret = String.Format("ComSensor {0} Value", Me.Index + 1)
				End If

				Return ret
			End Get
		End Property

		''' <summary>
		''' Returns the <see cref="Image"/> for this <see cref="Shape"/>.
		''' </summary>
		Protected Overrides Function InternalGetImage() As Image
			'Find a resource under /BraretixControls/Shapes/Templates
			Return Shape.GetBlockImage("SmartSensorInput")
		End Function

		''' <summary>
		''' Gets the <see cref="BlockCategory">category</see> of this Block.
		''' </summary>
		''' <returns>A <see cref="BlockCategory"/> enumerated value representing the category of this Block.</returns>
		Public Overrides ReadOnly Property Category() As BlockCategory
			Get
				Return BlockCategory.SmartSensor
			End Get
		End Property

#End Region

#Region "ModuleIndex"
		''' <summary>
		''' Id of the Index <see cref="ShapeProperty">property</see>.
		''' </summary>
		<Browsable(False)>
		Public ReadOnly Property IndexProperty As LimitedResourceProperty Implements ILimitedResource.IndexProperty
			Get
				' The key must match the name registered in CreateProperties.
				Return DirectCast(Me.Properties.Item("ModuleIndex"), LimitedResourceProperty)
			End Get
		End Property

		''' <summary>
		''' Gets the index of the module from the <see cref="IPSmartVueModuleResource">SmartVue Module resource</see>.
		''' </summary>
		''' <value>The index of the module from the <see cref="IPSmartVueModuleResource">SmartVue Module resource</see>.</value>
		<Browsable(False)>
		Public Property Index As Integer Implements ILimitedResource.Index
			Get
				Return CInt(Me.IndexProperty.Value)
			End Get
			Set(ByVal value As Integer)
				Me.IndexProperty.Value = value
			End Set
		End Property

		''' <summary>
		''' Gets the <see cref="Type"/> of the resource this block represents.
		''' </summary>
		''' <value>The <see cref="Type"/> of the resource this block represents.</value>
		Public Overridable ReadOnly Property ResourceType As Type Implements ILimitedResource.ResourceType
			Get
				' CreateProperties also passes this type to the ModuleIndex property, so an
				' override changes both.
				Return GetType(IPSmartVueModuleResource)
			End Get
		End Property

#End Region

#Region "Register"
		''' <summary>
		''' Id of the Register <see cref="ShapeProperty">property</see>.
		''' </summary>
		<Browsable(False)>
		Public ReadOnly Property RegisterProperty As StringProperty
			Get
				' The key must match the name registered in CreateProperties.
				Return DirectCast(Me.Properties.Item("Register"), StringProperty)
			End Get
		End Property

		''' <summary>
		''' Gets or sets the name of the value to use.
		''' </summary>
		''' <value>The name of the value to use.</value>
		<Description("The name of the value to use."),
		 DisplayName("Value"),
		 DCCategory("General_CategoryAttribute_Design"),
		 DefaultValue(""),
		 TypeConverter(GetType(IPSmartVueRegisterConverter)),
		 CompilationTrigger(),
		 RefreshProperties(RefreshProperties.All)>
		Public Property Register As String
			Get
				Return CStr(Me.RegisterProperty.Value)
			End Get
			Set(ByVal value As String)
				Me.RegisterProperty.Value = value
			End Set
		End Property

#End Region

#Region "Ports"
		''' <summary>
		''' Gets the <see cref="Input">Input port</see> of this <see cref="Shape"/>.
		''' </summary>
		<Browsable(False)>
		Public ReadOnly Property InputInput As InputPort
			Get
				Return DirectCast(Me.InputPorts.Item("Input"), InputPort)
			End Get
		End Property

		''' <summary>
		''' Gets the <see cref="Output">Output port</see> of this <see cref="Shape"/>.
		''' </summary>
		<Browsable(False)>
		Public ReadOnly Property OutOutput As OutputPort
			Get
				Return DirectCast(Me.OutputPorts.Item("Output"), OutputPort)
			End Get
		End Property

		''' <summary>
		''' Gets the <see cref="Update">Update port</see> of this <see cref="Shape"/>.
		''' </summary>
		<Browsable(False)>
		Public ReadOnly Property UpdateOutput As OutputPort
			Get
				Return DirectCast(Me.OutputPorts.Item("Update"), OutputPort)
			End Get
		End Property

#End Region

#Region "Constructor and Creators"
		''' <summary>
		''' Creates a new <see cref="IPSmartVueRegister"/> instance.
		''' </summary>
		Public Sub New()
			Me.Width = 132
			CreatePorts()
			' Until Index is changed, a block in a project is named "ComSensor 1 Value" unless its
			' register is global.
			Me.Index = 0
			' The Update port is typed numeric but displayed with a Boolean format. This is set
			' only in this constructor.
			DirectCast(Me.UpdateOutput, Port).Format = New Gpl.Model.Shapes.Blocks.BooleanFormat()
		End Sub

		''' <summary>
		''' Creates a new <see cref="IPSmartVueRegister"/> instance during deserialization.
		''' </summary>
		''' <param name="info">The <see cref="SerializationInfo"/> to use when deserializing.</param>
		''' <param name="context">The <see cref="StreamingContext"/> to use when deserializing.</param>
		Protected Sub New(info As SerializationInfo, context As StreamingContext)
			MyBase.New(info, context)

			' Ports are built the same way as in the parameterless constructor, after the base
			' constructor has run.
			CreatePorts()
		End Sub

		''' <summary>
		''' Creates the <see cref="ShapeProperty">properties</see> of this <see cref="Shape"/>.
		''' </summary>
		Protected Overrides Sub CreateProperties()

			Me.Properties.Add(New LimitedResourceProperty("ModuleIndex", Me.ResourceType))
			' Set immediately after adding, through the IndexProperty accessor, which reads the
			' property back by its "ModuleIndex" key.
			Me.IndexProperty.DisableResourceManagement = True

			Me.Properties.Add(New StringProperty("Register"))
		End Sub

		''' <summary>
		''' Creates the ports for this <see cref="Shape"/>.
		''' </summary>
		Private Sub CreatePorts()

			'Add input ports.
			Me.InputPorts.Add(New InputPort(Me, "Input", PortType.Numeric, False, 1))

			'Add output ports.
			Me.OutputPorts.Add(New OutputPort(Me, "Output", PortType.Numeric, False))
			' Update stays hidden from the diagram. It is still reachable through UpdateOutput.
			Me.OutputPorts.Add(New OutputPort(Me, "Update", PortType.Numeric, False))
			Me.UpdateOutput.Visible = False
		End Sub

		''' <summary>
		''' Clones this <see cref="IPSmartVueRegister"/> instance.
		''' </summary>
		''' <returns>A cloned <see cref="Shape"/>.</returns>
		Public Overrides Function Clone() As Shape
			' The clone gets its ports, width and initial Index from its own constructor. Anything
			' else carries over only through CopyShapeProperties.
			Dim sh As New IPSmartVueRegister
			MyBase.CopyShapeProperties(sh)
			Return sh
		End Function

		''' <summary>
		''' See base class documentation : <see cref="Shape.OnPropertyChanged(Braretix.Gpl.Model.Shapes.ShapeProperty, Object, Object)">OnPropertyChanged</see>
		''' </summary>
		''' <param name="prop">The property that raised the event.</param>
		''' <param name="oldValue">The value before the modification of the property.</param>
		''' <param name="newValue">The value after the modification of the property.</param>
		Protected Overrides Sub OnPropertyChanged(ByVal prop As ShapeProperty, ByVal oldValue As Object, ByVal newValue As Object)

			MyBase.OnPropertyChanged(prop, oldValue, newValue)

			' The check is by instance, not by name, so only changes to this block's Register
			' property rename the block.
			If Object.ReferenceEquals(prop, Me.RegisterProperty) Then
				' Clearing the register leaves the block's previous name in place instead of
				' blanking it.
				If Not String.IsNullOrEmpty(Me.Register) Then
					Me.Name = Me.Register
				End If
			End If

		End Sub

#End Region

	End Class

	''' <summary>
	''' Both the register block and the selector block use this converter for their Register
	''' property.
	''' </summary>
	Public Class IPSmartVueRegisterConverter
		Inherits TypeConverter

		''' <summary>
		''' Gets a value that determines whether the object supports standard values.
		''' </summary>
		''' <param name="context">The current <see cref="ITypeDescriptorContext">Type</see> descriptor context.</param>
		''' <returns>Always <c><see cref="Boolean">True</see></c>.</returns>
		Public Overrides Function GetStandardValuesSupported(ByVal context As ITypeDescriptorContext) As Boolean
			Return True
		End Function

		''' <summary>
		''' Gets a collection of standard values that the object supports.
		''' </summary>
		''' <param name="context">The current <see cref="ITypeDescriptorContext">Type</see> descriptor context.</param>
		''' <returns>A standard values collection consisting of the register names of the edited shape's project.</returns>
		Public Overrides Function GetStandardValues(ByVal context As ITypeDescriptorContext) As StandardValuesCollection

			Dim shp As Shape
			' With several shapes selected, the grid passes an array. Only the first shape's
			' project supplies the list of names.
			If TypeOf (context.Instance) Is Array Then
				shp = DirectCast(DirectCast(context.Instance, Array).GetValue(0), Shape)
			Else
				shp = DirectCast(context.Instance, Shape)
			End If

			Return New StandardValuesCollection(GetRegisterNames(shp))
		End Function

		Public Shared Function GetRegisterNames(ByVal objectToEdit As Shape) As List(Of String)
			Dim lstRegEnums As New List(Of String)
			' Without a project there is nothing to list, and an empty list is returned rather
			' than Nothing.
			If objectToEdit.Project IsNot Nothing Then
				Dim res As IPSmartVueSceneConfigurationResource
				' If this returns Nothing, the list stays empty and the grid offers no values.
				res = DirectCast(objectToEdit.Project.ResourceManager.CreateNextResource(GetType(IPSmartVueSceneConfigurationResource), Nothing), IPSmartVueSceneConfigurationResource)
				If res IsNot Nothing Then
					For Each reg As SmartVueRegister In res.SceneManager.GetAllRegisters
						' Registers hidden from the user or with an empty name are left out. Names
						' are not deduplicated, so two registers sharing a name appear twice.
						If reg.IsVisibleToUser AndAlso
							Not String.IsNullOrEmpty(reg.Name.Value) Then
							lstRegEnums.Add(reg.Name.Value)
						End If
					Next
					' The default string comparer sorts by the current culture, so the order can
					' differ between machines.
					lstRegEnums.Sort()
				End If
			End If
			Return lstRegEnums
		End Function

		''' <summary>
		''' Gets a value indicating whether this converter can convert an object in the given source Type to a <see cref="String"/> using the context.
		''' </summary>
		''' <param name="context">The current <see cref="ITypeDescriptorContext">Type</see> descriptor context.</param>
		''' <param name="sourceType">The <see cref="Type">Type</see> you want to convert from.</param>
		''' <returns>A <c><see cref="Boolean">Boolean</see></c> value representing whether this converter can convert an object in the given source Type to a <see cref="String"/>.
		''' When the source Type is <see cref="String"/>, <c><see cref="Boolean">True</see></c> is always returned; otherwise <c><see cref="Boolean">False</see></c> is returned.</returns>
		Public Overrides Function CanConvertFrom(ByVal context As ITypeDescriptorContext, ByVal sourceType As System.Type) As Boolean
			' Strings are accepted as-is, which keeps register names round-tripping unchanged
			' through the grid.
			If sourceType Is GetType(String) Then
				Return True
			End If
			Return MyBase.CanConvertFrom(context, sourceType)
		End Function

		''' <summary>
		''' Converts from the given value to the type of this converter.
		''' </summary>
		''' <param name="context">The current <see cref="ITypeDescriptorContext">Type</see> descriptor context.</param>
		''' <param name="culture">The <see cref="CultureInfo"/> to use as the current culture.</param>
		''' <param name="value">The <see cref="Object"/> to convert.</param>
		''' <returns>The converted <see cref="Object"/>.</returns>
		Public Overrides Function ConvertFrom(ByVal context As ITypeDescriptorContext, ByVal culture As Globalization.CultureInfo, ByVal value As Object) As Object
			If TypeOf value Is String Then
				' The string is not checked against the standard values.
				Return value
			End If
			Return MyBase.ConvertFrom(context, culture, value)
		End Function

		''' <summary>
		''' Converts from the given value to a <see cref="String"/>.
		''' </summary>
		''' <param name="context">The current <see cref="ITypeDescriptorContext">Type</see> descriptor context.</param>
		''' <param name="culture">The <see cref="CultureInfo"/> to use as the current culture.</param>
		''' <param name="value">The <see cref="Object"/> to convert.</param>
		''' <param name="destinationType">The <see cref="Type">Type</see> to convert the <see cref="Object">value</see> parameter to.</param>
		''' <returns>The converted <see cref="Object"/>.</returns>
		Public Overrides Function ConvertTo(ByVal context As ITypeDescriptorContext, ByVal culture As Globalization.CultureInfo, ByVal value As Object, ByVal destinationType As System.Type) As Object
			If destinationType Is GetType(String) Then
				Return CStr(value)
			End If
			Return MyBase.ConvertTo(context, culture, value, destinationType)
		End Function

		''' <summary>
		''' Gets a value indicating whether the list of standard values returned from <see cref="System.ComponentModel.TypeConverter.GetStandardValues()">GetStandardValues()</see> is an exclusive list.
		''' </summary>
		''' <param name="context">The current <see cref="ITypeDescriptorContext">Type</see> descriptor context.</param>
		''' <returns>Always <c><see cref="Boolean">True</see></c>.</returns>
		Public Overrides Function GetStandardValuesExclusive(ByVal context As ITypeDescriptorContext) As Boolean
			' The grid shows only a drop-down, so a user can pick only names from
			' GetRegisterNames. ConvertFrom still passes any string through unchanged.
			Return True
		End Function
	End Class

	''' <summary>
	''' Represents a Braretix Controls SmartVue register value.
	''' </summary>
	<Serializable(), SinglePlatformRequirement("IP"), SinglePlatformRequirement("Template:SmartVueModule"), ContextualHelp(1100)>
	Public Class IPSmartVueRegisterSelector
		Inherits CollapsibleBlock

#Region "Generic overrides"
		''' <summary>
		''' Gets a <c>String</c> used for logging.
		''' </summary>
		''' <returns>The <c>String</c> name of this <see cref="Shape">block instance.</see></returns>
		Public Overrides ReadOnly Property ProgrammaticName() As String
			Get
				' Unlike the register block, this name does not depend on the selected register or
				' on any index.
				Return "ComSensor Value Selector"
			End Get
		End Property

		''' <summary>
		''' Returns the <see cref="Image"/> for this <see cref="Shape"/>.
		''' </summary>
		Protected Overrides Function InternalGetImage() As Image
			'Find a resource under /BraretixControls/Shapes/Templates
			Return Shape.GetBlockImage("SmartSensorInput")
		End Function

		''' <summary>
		''' Gets the <see cref="BlockCategory">category</see> of this Block.
		''' </summary>
		''' <returns>A <see cref="BlockCategory"/> enumerated value representing the category of this Block.</returns>
		Public Overrides ReadOnly Property Category() As BlockCategory
			Get
				Return BlockCategory.SmartSensor
			End Get
		End Property

#End Region

#Region "Register"
		''' <summary>
		''' Id of the Register <see cref="ShapeProperty">property</see>.
		''' </summary>
		<Browsable(False)>
		Public ReadOnly Property RegisterProperty As StringProperty
			Get
				' The key must match the name registered in CreateProperties.
				Return DirectCast(Me.Properties.Item("Register"), StringProperty)
			End Get
		End Property

		''' <summary>
		''' Gets or sets the name of the value to select.
		''' </summary>
		''' <value>The name of the value to select.</value>
		<Description("The name of the value to select."),
		 DisplayName("Value"),
		 DCCategory("General_CategoryAttribute_Design"),
		 DefaultValue(""),
		 TypeConverter(GetType(IPSmartVueRegisterConverter)),
		 CompilationTrigger(),
		 RefreshProperties(RefreshProperties.All)>
		Public Property Register As String
			Get
				Return CStr(Me.RegisterProperty.Value)
			End Get
			Set(ByVal value As String)
				Me.RegisterProperty.Value = value
			End Set
		End Property

#End Region

#Region "Ports"

		''' <summary>
		''' Gets the <see cref="Output">Output port</see> of this <see cref="Shape"/>.
		''' </summary>
		<Browsable(False)>
		Public ReadOnly Property OutOutput As OutputPort
			Get
				Return DirectCast(Me.OutputPorts.Item("Output"), OutputPort)
			End Get
		End Property

#End Region

#Region "Constructor and Creators"
		''' <summary>
		''' Creates a new <see cref="IPSmartVueRegisterSelector"/> instance.
		''' </summary>
		Public Sub New()
			' This block is wider than the register block, which uses 132.
			Me.Width = 180
			CreatePorts()
		End Sub

		''' <summary>
		''' Creates a new <see cref="IPSmartVueRegisterSelector"/> instance during deserialization.
		''' </summary>
		''' <param name="info">The <see cref="SerializationInfo"/> to use when deserializing.</param>
		''' <param name="context">The <see cref="StreamingContext"/> to use when deserializing.</param>
		Protected Sub New(ByVal info As SerializationInfo, ByVal context As StreamingContext)
			MyBase.New(info, context)

			CreatePorts()
		End Sub

		''' <summary>
		''' Creates the <see cref="ShapeProperty">properties</see> of this <see cref="Shape"/>.
		''' </summary>
		Protected Overrides Sub CreateProperties()

			' The empty default matches the DefaultValue("") attribute on Register, so the grid
			' shows an unset register as not modified.
			Me.Properties.Add(New StringProperty("Register", String.Empty))
		End Sub

		''' <summary>
		''' Creates the ports for this <see cref="Shape"/>.
		''' </summary>
		Private Sub CreatePorts()

			'Add output ports.
			Me.OutputPorts.Add(New OutputPort(Me, "Output", PortType.Numeric, False))

		End Sub

		''' <summary>
		''' Clones this <see cref="IPSmartVueRegisterSelector"/> instance.
		''' </summary>
		''' <returns>A cloned <see cref="Shape"/>.</returns>
		Public Overrides Function Clone() As Shape
			Dim sh As New IPSmartVueRegisterSelector
			MyBase.CopyShapeProperties(sh)
			Return sh
		End Function

		''' <summary>
		''' See base class documentation : <see cref="Shape.OnPropertyChanged(Braretix.Gpl.Model.Shapes.ShapeProperty, Object, Object)">OnPropertyChanged</see>
		''' </summary>
		''' <param name="prop">The property that raised the event.</param>
		''' <param name="oldValue">The value before the modification of the property.</param>
		''' <param name="newValue">The value after the modification of the property.</param>
		Protected Overrides Sub OnPropertyChanged(ByVal prop As ShapeProperty, ByVal oldValue As Object, ByVal newValue As Object)

			MyBase.OnPropertyChanged(prop, oldValue, newValue)

			' The check is by instance, so only changes to Register rename this block. An empty
			' value keeps the previous name.
			If Object.ReferenceEquals(prop, Me.RegisterProperty) Then
				If Not String.IsNullOrEmpty(Me.Register) Then
					Me.Name = Me.Register
				End If
			End If

		End Sub

#End Region

	End Class
End Namespace
