Imports System.Collections.Generic

Imports System.ComponentModel
Imports System.Drawing.Design

Imports Braretix.Gpl.Model.Configuration
Imports Braretix.Gpl.Model.Configuration.ShortStack
Imports Braretix.Gpl.Model.Configuration.Common
imports Braretix.Gpl.Model.CustomEnumerations

Namespace Shapes.Blocks.ShortStack
	''' <summary>
	''' <c>ShortStackSmartVueRegister</c> represents a SmartVue Module that is connected to a Smart Sensor.
	''' </summary>
	''' <remarks></remarks>
	<Serializable(), SinglePlatformRequirement("ShortStack"), SinglePlatformRequirement("ComSensor"), ContextualHelp(914)> _
	Public Class ShortStackSmartVueRegister : Inherits CollapsibleBlock : Implements ILimitedResource
		''' <summary>
		''' Overrides <see cref="Block.ProgrammaticName"/> in order to return the name of the resource.
		''' </summary>
		''' <value>The name of the block</value>
		''' <remarks></remarks>
		Public Overrides ReadOnly Property ProgrammaticName() As String
			Get
				' With no project there is no register to resolve, so a generic name is used.
				If Me.Project Is Nothing Then
					Return "ComSensor Value"
				End If

				Dim resource As SmartVueResource = Nothing
				' Only resource index 0 is looked up, and a missing ResourceManager leaves
				' resource as Nothing, which skips the shared-register check.
				If Not Me.Project.ResourceManager Is Nothing Then resource = CType(Me.Project.ResourceManager.GetResourceInfo(GetType(SmartVueResource), 0, True), SmartVueResource)

				If Not resource Is Nothing Then
					Dim register As SmartVueRegister = resource.SceneManager.GetRegister(Me.Register)
					' Shared registers are not tied to one module, so their name carries no module
					' number.
					If Not register Is Nothing AndAlso register.Section = SmartVueRegisterSection.SharedRegisters Then
						Return "Global ComSensor Value"
					End If
				End If

				' Index is zero-based and shown one-based: Index 0 gives "ComSensor 1 Value".
				Return String.Format("ComSensor {0} Value", Me.Index + 1)
			End Get
		End Property

		''' <summary>
		''' Overrides <see cref="Block.InternalGetImage"/> in order to specify the proper image.
		''' </summary>
		''' <returns></returns>
		''' <remarks></remarks>
		Protected Overrides Function InternalGetImage() As System.Drawing.Image
			Return GetBlockImage("SmartSensorInput")
		End Function

		''' <summary>
		''' Overrides <see cref="Block.Category"/> in order to change the block's category.
		''' </summary>
		''' <value></value>
		''' <remarks></remarks>
		Public Overrides ReadOnly Property Category() As BlockCategory
			Get
				Return BlockCategory.SmartSensor
			End Get
		End Property

		''' <summary>
		''' Gets the index of the SmartVVue module.
		''' </summary>
		''' <value>The index of the input.</value>
		''' <remarks></remarks>
		<Browsable(False)> _
		Public ReadOnly Property IndexProperty() As LimitedResourceProperty Implements ILimitedResource.IndexProperty
			Get
				' This block uses the key "ModuleIndex", unlike the module block's "Index"; it
				' must match CreateProperties.
				Return CType(Properties("ModuleIndex"), LimitedResourceProperty)
			End Get
		End Property


		''' <summary>
		''' Gets or sets the index of the module.
		''' </summary>
		''' <value></value>
		''' <remarks></remarks>
		<Browsable(False)> _
		Public Property Index() As Integer Implements ILimitedResource.Index
			Get
				Return CInt(Me.IndexProperty.Value)
			End Get
			Set(ByVal value As Integer)
				Me.IndexProperty.Value = value
			End Set
		End Property

		''' <summary>
		''' Gets the type of the resource.
		''' </summary>
		''' <value>A <see cref="System.Type">Type</see></value>
		''' <remarks></remarks>
		<Browsable(False)> _
		Public ReadOnly Property ResourceType() As System.Type Implements ILimitedResource.ResourceType
			Get
				' The limited resource is the module resource, while the register list and name
				' come from SmartVueResource.
				Return GetType(ShortStackSmartVueModuleResource)
			End Get
		End Property

		''' <summary>
		''' Gets the RegisterProperty.
		''' </summary>
		''' <remarks></remarks>
		<Browsable(False)> _
		Public ReadOnly Property RegisterProperty() As StringProperty
			Get
				Return CType(Me.Properties("Register"), StringProperty)
			End Get
		End Property

		''' <summary>
		''' Gets or sets the Register.
		''' </summary>
		''' <value></value>
		''' <remarks></remarks>
		<Description("The name of the value to use."), DisplayName("Value")> _
		 <DCCategory("General_CategoryAttribute_Design")> <DefaultValue("")> <TypeConverter(GetType(ShortStackSmartVueRegisterConverter))> _
		<CompilationTrigger()> <RefreshPropertiesAttribute(RefreshProperties.All)> Public Property Register() As String
			Get
				Return CType(Me.RegisterProperty.Value, String)
			End Get
			Set(ByVal value As String)
				Me.RegisterProperty.Value = value
			End Set
		End Property

		''' <summary>
		''' Gets the Input input port.
		''' </summary>
		''' <value>An <see cref="InputPort"></see></value>
		''' <remarks></remarks>
		<Browsable(False)> _
		Public ReadOnly Property InputInput() As InputPort
			Get
				Return CType(InputPorts("Input"), InputPort)
			End Get
		End Property

		''' <summary>
		''' Gets the Output output port.
		''' </summary>
		''' <value>An <see cref="OutputPort"></see></value>
		''' <remarks></remarks>
		<Browsable(False)> _
		Public ReadOnly Property OutOutput() As OutputPort
			Get
				Return CType(OutputPorts("Output"), OutputPort)
			End Get
		End Property

		''' <summary>
		''' Gets the Update output port.
		''' </summary>
		''' <value>An <see cref="OutputPort"></see></value>
		''' <remarks></remarks>
		<Browsable(False)> _
		Public ReadOnly Property UpdateOutput() As OutputPort
			Get
				Return CType(OutputPorts("Update"), OutputPort)
			End Get
		End Property

		''' <summary>
		''' Creates a new instance.
		''' </summary>
		''' <remarks></remarks>
		Public Sub New()
			Me.Width = 132

			Me.CreatePorts()
			' A new block always starts on module index 0.
			Me.Index = 0

			Me.UpdateOutput.Format = New BooleanFormat()
		End Sub

		''' <summary>
		''' Initializes the new instance by deserializing it
		''' </summary>
		''' <param name="info"></param>
		''' <param name="context"></param>
		''' <remarks></remarks>
		Protected Sub New(ByVal info As System.Runtime.Serialization.SerializationInfo, ByVal context As System.Runtime.Serialization.StreamingContext)
			MyBase.New(info, context)

			' Ports are rebuilt, but the BooleanFormat on Update is not reapplied on this path.
			Me.CreatePorts()
		End Sub

		''' <summary>
		''' Overrides <see cref="Shape.CreateProperties"/> in order to add the index property.
		''' </summary>
		''' <remarks></remarks>
		Protected Overrides Sub CreateProperties()
			Me.Properties.Add(New LimitedResourceProperty("ModuleIndex", GetType(ShortStackSmartVueModuleResource)))
			' This must follow the Add above, because IndexProperty finds the property by name.
			Me.IndexProperty.DisableResourceManagement = True
			' The empty default matches the DefaultValue("") attribute on Register, and
			' ProgrammaticName and OnPropertyChanged both treat it as no register.
			Me.Properties.Add(New StringProperty("Register", String.Empty))
		End Sub

		''' <summary>
		''' Creates the ports on the block.
		''' </summary>
		''' <remarks></remarks>
		Private Sub CreatePorts()
			InputPorts.Add(New InputPort(Me, "Input", PortType.Numeric, False, 1))
			OutputPorts.Add(New OutputPort(Me, "Output", PortType.Numeric, False))

			OutputPorts.Add(New OutputPort(Me, "Update", PortType.Numeric, False))
			' Update starts hidden, and nothing in this class shows it.
			Me.UpdateOutput.Visible = False
		End Sub

		''' <summary>
		''' Overrides <see cref="Shape.Clone"/> in order to return a valid filter shape.
		''' </summary>
		''' <returns>A clone of this object.</returns>
		''' <remarks></remarks>
		Public Overrides Function Clone() As Shape
			Dim shape As New ShortStackSmartVueRegister()
			Me.CopyShapeProperties(shape)
			Return shape
		End Function

		''' <summary>
		''' Updates the output port type.
		''' </summary>
		''' <param name="prop"></param>
		''' <param name="oldValue"></param>
		''' <param name="newValue"></param>
		''' <remarks></remarks>
		Protected Overrides Sub OnPropertyChanged(ByVal prop As ShapeProperty, ByVal oldValue As Object, ByVal newValue As Object)
			MyBase.OnPropertyChanged(prop, oldValue, newValue)

			If prop Is Me.RegisterProperty Then
				' The block is renamed after the chosen register; clearing the register keeps the
				' previous name.
				If Not String.IsNullOrEmpty(Me.Register) Then Me.Name = Me.Register
			End If
		End Sub

	End Class

	''' <summary>
	''' Fills the "Value" property's drop-down with the names of user-visible registers and, being
	''' exclusive, allows only those names.
	''' </summary>
	Public Class ShortStackSmartVueRegisterConverter : Inherits TypeConverter

		Public Overrides Function GetStandardValuesSupported(ByVal context As ITypeDescriptorContext) As Boolean
			Return True
		End Function

		Public Overrides Function GetStandardValues(ByVal context As ITypeDescriptorContext) As TypeConverter.StandardValuesCollection
			Dim objectToEdit As Shape
			' When several shapes are selected, the grid passes an array and only the first shape
			' supplies the list.
			If TypeOf context.Instance Is Array Then
				objectToEdit = CType(CType(context.Instance, Array).GetValue(0), Shape)
			Else
				objectToEdit = CType(context.Instance, Shape)
			End If

			Return New TypeConverter.StandardValuesCollection(ShortStackSmartVueRegisterConverter.GetRegisterNames(objectToEdit))
		End Function

		''' <summary>
		''' Gives an empty list when the shape has no project; hidden and unnamed registers are
		''' skipped, and duplicate names are kept.
		''' </summary>
		Public Shared Function GetRegisterNames(ByVal objectToEdit As Shape) As List(Of String)
			Dim names As New List(Of String)

			If Not objectToEdit.Project Is Nothing Then
				Dim resource As SmartVueResource = CType(objectToEdit.Project.ResourceManager.GetResourceInfo(GetType(SmartVueResource), 0, True), SmartVueResource)

				If Not resource Is Nothing Then
					For Each register As SmartVueRegister In resource.SceneManager.GetAllRegisters()
						If register.IsVisibleToUser AndAlso Not String.IsNullOrEmpty(register.Name.Value) Then
							names.Add(register.Name.Value)
						End If
					Next
				End If

				' The default string comparer is culture-sensitive, so the order can differ
				' between cultures.
				names.Sort()
			End If

			Return names
		End Function

		Public Overrides Function CanConvertFrom(ByVal context As ITypeDescriptorContext, ByVal sourceType As Type) As Boolean
			If sourceType Is GetType(String) Then
				Return True
			End If

			Return MyBase.CanConvertFrom(context, sourceType)
		End Function

		Public Overrides Function ConvertFrom(ByVal context As ITypeDescriptorContext, ByVal culture As System.Globalization.CultureInfo, ByVal value As Object) As Object
			If TypeOf value Is String Then
				' Strings pass through unchanged and are not checked against the register list
				' here.
				Return value
			End If

			Return MyBase.ConvertFrom(context, culture, value)
		End Function

		Public Overrides Function ConvertTo(ByVal context As ITypeDescriptorContext, ByVal culture As System.Globalization.CultureInfo, ByVal value As Object, ByVal destinationType As System.Type) As Object
			If destinationType Is GetType(String) Then
				Return CStr(value)
			End If

			Return MyBase.ConvertTo(context, culture, value, destinationType)
		End Function

		Public Overrides Function GetStandardValuesExclusive(ByVal context As System.ComponentModel.ITypeDescriptorContext) As Boolean
			' Exclusive values make the grid offer a drop-down list rather than a free-text field.
			Return True
		End Function

	End Class

End Namespace
