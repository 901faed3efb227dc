Imports System.ComponentModel
Imports System.Drawing
Imports System.Runtime.Serialization
Imports Braretix.Gpl.Model.Compilation.IP
Imports Braretix.Gpl.Model.Shapes

Namespace Shapes.Blocks.IP
	''' <summary>
	''' Provides the logic to bind a RemoteUnit attributes
	''' </summary>
	<Serializable, _
	SinglePlatformRequirement("IP"), _
	SinglePlatformRequirement("Debug")> _
	Public Class IPSmartVueRegisterToObjectBinder
		Inherits CompositeBlock
		''' <summary>
		''' Returns the programmatic name for this block.
		''' </summary>
		Public Overrides ReadOnly Property ProgrammaticName() As String
			Get
				Return "SmartVueRegisterObjectBinder"
			End Get
		End Property

		''' <summary>
		''' Returns the block image to use.
		''' </summary>
		Protected Overrides Function InternalGetImage() As Image
			Return Nothing
		End Function

		''' <summary>
		''' Gets the block category.
		''' </summary>
		Public Overrides ReadOnly Property Category() As BlockCategory
			Get
				Return BlockCategory.General
			End Get
		End Property

		''' <summary>
		''' Gets the remote unit index property.
		''' </summary>
		<Browsable(False)> _
		Public ReadOnly Property ObjectIndexProperty() As IntegerProperty
			Get
				Return DirectCast(Me.Properties("ObjectIndex"), IntegerProperty)
			End Get
		End Property

		''' <summary>
		''' Gets the register module index property.
		''' </summary>
		<Browsable(False)> _
		Public ReadOnly Property RegisterModuleIndexProperty() As IntegerProperty
			Get
				Return DirectCast(Me.Properties("RegisterModuleIndex"), IntegerProperty)
			End Get
		End Property

		''' <summary>
		''' Gets the register index property.
		''' </summary>
		<Browsable(False)> _
		Public ReadOnly Property RegisterIndexProperty() As IntegerProperty
			Get
				Return DirectCast(Me.Properties("RegisterIndex"), IntegerProperty)
			End Get
		End Property

		''' <summary>
		''' Gets the write priority property.
		''' </summary>
		<Browsable(False)> _
		Public ReadOnly Property WritePriorityProperty() As IntegerProperty
			Get
				Return DirectCast(Me.Properties("WritePriority"), IntegerProperty)
			End Get
		End Property

		''' <summary>
		''' Gets the memory position property.
		''' </summary>
		<Browsable(False)> _
		Public ReadOnly Property MemoryElementProperty() As IntegerProperty
			Get
				Return DirectCast(Me.Properties("MemoryElement"), IntegerProperty)
			End Get
		End Property

		''' <summary>
		''' Returns the OffsetValue property
		''' </summary>
		Public ReadOnly Property OffsetValueProperty() As BooleanProperty
			Get
				Return DirectCast(Properties("OffsetValue"), BooleanProperty)
			End Get
		End Property

		''' <summary>
		''' Returns the BindingDirection property
		''' </summary>
		Public ReadOnly Property BindingDirectionProperty() As IntegerProperty
			Get
				Return DirectCast(Properties("BindingDirection"), IntegerProperty)
			End Get
		End Property

		''' <summary>
		''' Gets or sets the zero-based index of the remote unit.
		''' </summary>
		<DCCategoryAttribute("General_CategoryAttribute_Design"), _
		Description("The zero-based index of the object."), _
		DefaultValue(0)> _
		Public Property ObjectIndex() As Integer
			Get
				Return CInt(Me.ObjectIndexProperty.Value)
			End Get
			Set(ByVal value As Integer)
				Me.ObjectIndexProperty.Value = value
				' The inner constant must follow the property, because the compiled blocks read
				' the constant, not the property.
				Me.m_ObjectIndexConstant.SingleValue = value
			End Set
		End Property

		''' <summary>
		''' Gets or sets the zero-based index of the register module.
		''' </summary>
		<DCCategoryAttribute("General_CategoryAttribute_Design"), _
		Description("The zero-based index of the SmartVue module."), _
		DefaultValue(0)> _
		Public Property RegisterModuleIndex() As Integer
			Get
				Return CInt(Me.RegisterModuleIndexProperty.Value)
			End Get
			Set(ByVal value As Integer)
				Me.RegisterModuleIndexProperty.Value = value
				' The register constant packs two indexes into one number: the module index in the
				' high 16 bits and the register index in the low 16 bits. Only the high half is
				' replaced here. For example, module 2 and register 5 give 2 * 65536 + 5 = 131077.
				Me.m_RegisterIndexConstant.SingleValue = (Me.m_RegisterIndexConstant.SingleValue And &HFFFFL) Or ((value And &HFFFF) << 16)
			End Set
		End Property

		''' <summary>
		''' Gets or sets the zero-based index of the register.
		''' </summary>
		<DCCategoryAttribute("General_CategoryAttribute_Design"), _
		Description("The zero-based index of the SmartVue register."), _
		DefaultValue(0)> _
		Public Property RegisterIndex() As Integer
			Get
				Return CInt(Me.RegisterIndexProperty.Value)
			End Get
			Set(ByVal value As Integer)
				Me.RegisterIndexProperty.Value = value
				' Only the low 16 bits are replaced, so the module index in the high half is kept.
				' Values above 16 bits are cut off: register 70000 keeps only 70000 And &HFFFF =
				' 4464.
				Me.m_RegisterIndexConstant.SingleValue = (CInt(Me.m_RegisterIndexConstant.SingleValue) And &HFFFF0000) Or (value And &HFFFF)
			End Set
		End Property

		''' <summary>
		''' Gets or sets the object write priority.
		''' </summary>
		<DCCategoryAttribute("General_CategoryAttribute_Design"), _
		Description("The priority used when writing the object."), _
		DefaultValue(16)> _
		Public Property WritePriority() As Integer
			Get
				Return CInt(Me.WritePriorityProperty.Value)
			End Get
			Set(ByVal value As Integer)
				Me.WritePriorityProperty.Value = value
				Me.m_WritePriorityConstant.SingleValue = value
			End Set
		End Property

		''' <summary>
		''' Gets or sets the memory element of the remote unit to read or write.
		''' </summary>
		<DCCategoryAttribute("General_CategoryAttribute_Design"), _
		Description("The memory element of the object to read or write."), _
		DefaultValue(0)> _
		Public Property MemoryElement() As IPMemoryElement
			Get
				' The value is stored as an integer and cast back to the enum.
				Return CType(CInt(Me.MemoryElementProperty.Value), IPMemoryElement)
			End Get
			Set(ByVal value As IPMemoryElement)
				Me.MemoryElementProperty.Value = value
				' Reads and writes of the object use the same memory element, so both directions
				' act on one value.
				Me.m_ObjectReader.MemoryElement = value
				Me.m_ObjectWriter.MemoryElement = value
			End Set
		End Property

		''' <summary>
		''' Gets whether at least one connection needs to be established with the block for it to be full operational
		''' </summary>
		Public Overrides ReadOnly Property RequiresAtLeastOneConnection() As Boolean
			Get
				' The inner blocks take their inputs from this block's own properties, so no
				' outside connection is needed.
				Return False
			End Get
		End Property

		''' <summary>
		''' Gets or sets whether to offset by one the value of the register and object.
		''' </summary>
		''' <remarks>
		''' Used to match the zero-based value of the SmartVue with one-based value 
		''' of a IP multistate value.
		''' </remarks>
		<DCCategoryAttribute("General_CategoryAttribute_Design"), _
		Description("Whether to offset by one the value of the register and object. Used to match the zero-based value of the SmartVue with one-based value of a IP multistate value."), _
		DefaultValue(False)> _
		Public Property OffsetValue() As Boolean
			Get
				Return CBool(DirectCast(OffsetValueProperty, ShapeProperty).Value)
			End Get

			Set(value As Boolean)
				DirectCast(OffsetValueProperty, ShapeProperty).Value = value
			End Set
		End Property

		''' <summary>
		''' Gets or sets the binding direction.
		''' </summary>
		<DCCategoryAttribute("General_CategoryAttribute_Design"), _
		Description("The direction of the binding."), _
		DefaultValue(GetType(IPSmartVueRegisterBindingDirection), "Both")> _
		Public Property BindingDirection() As IPSmartVueRegisterBindingDirection
			Get
				Return CType(CInt(BindingDirectionProperty.Value), IPSmartVueRegisterBindingDirection)
			End Get
			Set(ByVal value As IPSmartVueRegisterBindingDirection)
				BindingDirectionProperty.Value = value
			End Set
		End Property

#Region "Contructors"
		''' <summary>
		''' Initializes a new instance of the <see cref="IPSmartVueRegisterToObjectBinder"/> class.
		''' </summary>
		Public Sub New()
			CreateBlocks()
		End Sub

		''' <summary>
		''' Initializes a new instance of the <see cref="IPSmartVueRegisterToObjectBinder"/> class
		''' by deserializing its data.
		''' </summary>
		''' <param name="info">An object containing the information required to deserialize the object.</param>
		''' <param name="context">The structure describing the source and destination for serialization.</param>
		Protected Sub New(ByVal info As SerializationInfo, ByVal context As StreamingContext)
			MyBase.New(info, context)
			' The inner blocks are not serialized, so they are rebuilt after deserializing. The
			' base constructor runs first so that CreateBlocks reads the restored property values.
			CreateBlocks()
		End Sub

#End Region

#Region "Methods"
		''' <summary>
		''' Creates the property objects.
		''' </summary>
		Protected Overrides Sub CreateProperties()
			Me.Properties.Add(New IntegerProperty("ObjectIndex", 0, 0))
			Me.Properties.Add(New IntegerProperty("RegisterModuleIndex", 0, 0))
			Me.Properties.Add(New IntegerProperty("RegisterIndex", 0, 0))
			Me.Properties.Add(New IntegerProperty("WritePriority", 16, 16))
			Me.Properties.Add(New IntegerProperty("MemoryElement", 0, 0))
			Me.Properties.Add(New BooleanProperty("OffsetValue", False, False))
			' 3 is the stored default direction. CreateBlocks tests its bits against
			' ObjectToRegister and RegisterToObject.
			Me.Properties.Add(New IntegerProperty("BindingDirection", 3, 3))
		End Sub

		''' <summary>
		''' These fields are replaced on every CreateBlocks call, so the setters always reach the
		''' blocks of the latest build.
		''' </summary>
		<NonSerialized> _
		Private m_ObjectIndexConstant As InternalConstantNumeric
		<NonSerialized> _
		Private m_RegisterIndexConstant As InternalConstantNumeric
		<NonSerialized> _
		Private m_WritePriorityConstant As InternalConstantNumeric
		<NonSerialized> _
		Private m_ObjectReader As GenericMemoryElementReader
		<NonSerialized> _
		Private m_ObjectWriter As GenericMemoryElementWriter

		''' <summary>
		''' Creates the internal blocks of the composite block.
		''' </summary>
		Private Sub CreateBlocks()
			' The block is rebuilt after every offset or direction change. Clearing first keeps
			' blocks from an earlier build out of the composition.
			Shapes.Clear()
			'create the blocks
			m_ObjectReader = New GenericMemoryElementReader()
			m_ObjectWriter = New GenericMemoryElementWriter()
			m_ObjectIndexConstant = New InternalConstantNumeric()
			m_RegisterIndexConstant = New InternalConstantNumeric()
			m_WritePriorityConstant = New InternalConstantNumeric()

			'initialize blocks
			m_RegisterIndexConstant.SingleValue = ((Me.RegisterModuleIndex And &HFFFF) << 16) Or (Me.RegisterIndex And &HFFFF)
			' These come from the stored properties, so a rebuilt or deserialized block starts
			' with the saved values.
			m_ObjectReader.MemoryElement = Me.MemoryElement
			m_ObjectWriter.MemoryElement = Me.MemoryElement
			m_WritePriorityConstant.SingleValue = Me.WritePriority
			m_ObjectIndexConstant.SingleValue = Me.ObjectIndex

			'value is written in the object if the value has changed in the register
			Dim valueWriteCondition As New SimpleConditionalBlock
			Dim objectWriter As New GenericMemoryElementWriter
			Dim registerValueReader As New GenericMemoryElementReader

			'only used if offset property is true, variable must be accessible for all offset property = true
			Dim subtract As New Subtract
			' This constant 1 is the offset subtracted when OffsetValue is set.
			Dim registerIndexOffsetValue As New InternalConstantNumeric(1)

			'create the links
			If (Me.BindingDirection And IPSmartVueRegisterBindingDirection.ObjectToRegister) = IPSmartVueRegisterBindingDirection.ObjectToRegister Then
				'create the links and blocks (in the links) if value must be offset for register or object
				Block.CreateLink(m_ObjectIndexConstant.OutputPorts("Output"), m_ObjectReader.InputPorts("Number"))
				Block.CreateLink(m_RegisterIndexConstant.OutputPorts("Output"), objectWriter.InputPorts("Number"))

				If Me.OffsetValue Then
					' Object to register with offset: the object value minus 1 is written to the
					' register, so object state 3 becomes register value 2.
					Block.CreateLink(m_ObjectReader.OutputPorts("Output"), subtract.InputPorts(0))
					Block.CreateLink(registerIndexOffsetValue.OutputPorts(0), subtract.InputPorts(1))
					Block.CreateLink(subtract.OutputPorts(0), objectWriter.InputPorts("Input"))
				Else
					Block.CreateLink(m_ObjectReader.OutputPorts("Output"), objectWriter.InputPorts("Input"))
				End If

			End If

			If (Me.BindingDirection And IPSmartVueRegisterBindingDirection.RegisterToObject) = IPSmartVueRegisterBindingDirection.RegisterToObject Then
				' The register update latch drives the Enabled input of the conditional block. The
				' object is written only when the register has been updated, not on every cycle.
				Block.CreateLink(registerValueReader.OutputPorts("Output"), valueWriteCondition.InputPorts("Enabled"))
				Block.CreateLink(m_RegisterIndexConstant.OutputPorts("Output"), registerValueReader.InputPorts("Number"))
			End If

			'set the layout of the blocks		
			valueWriteCondition.PageSize = New Size(1100, 850)
			valueWriteCondition.Bounds = New Rectangle(672, 312, 204, 48)
			valueWriteCondition.Name = "Write Object If Register Update"

			m_ObjectReader.Bounds = New Rectangle(192, 192, 180, 48)
			m_ObjectReader.Name = "Read Object"
			m_ObjectIndexConstant.Bounds = New Rectangle(48, 216, 60, 12)

			' The block named "Write Register" always writes RegisterValue at the packed register
			' index, whatever MemoryElement is set to.
			objectWriter.MemoryElement = IPMemoryElement.SmartVueRegister
			objectWriter.Bounds = New Rectangle(672, 132, 204, 72)
			objectWriter.Name = "Write Register"

			registerValueReader.MemoryElement = IPMemoryElement.SmartVueRegisterUpdate
			registerValueReader.Bounds = New Rectangle(192, 312, 180, 48)
			registerValueReader.Name = "Read Register Update"

			m_RegisterIndexConstant.Bounds = New Rectangle(48, 156, 60, 12)

			subtract.Location = New Point(504, 192)
			registerIndexOffsetValue.Location = New Point(420, 228)
			registerIndexOffsetValue.Width = 48

			'add the blocks to the composition
			If (Me.BindingDirection And IPSmartVueRegisterBindingDirection.ObjectToRegister) = IPSmartVueRegisterBindingDirection.ObjectToRegister Then
				If Me.OffsetValue Then
					Me.Shapes.Add(subtract)
					Me.Shapes.Add(registerIndexOffsetValue)
				End If

				Me.Shapes.Add(m_ObjectIndexConstant)
				Me.Shapes.Add(m_ObjectReader)
				Me.Shapes.Add(objectWriter)
			End If

			If (Me.BindingDirection And IPSmartVueRegisterBindingDirection.RegisterToObject) = IPSmartVueRegisterBindingDirection.RegisterToObject Then
				Me.Shapes.Add(registerValueReader)
				Me.Shapes.Add(valueWriteCondition)
			End If

			' The packed register constant feeds both directions, so it is added whenever any
			' direction is set.
			If Me.BindingDirection <> IPSmartVueRegisterBindingDirection.None Then
				Me.Shapes.Add(m_RegisterIndexConstant)
			End If

			Dim objectIndexReaderIndex As New InternalConstantNumeric()
			Dim objectValue As New GenericMemoryElementReader
			Dim registerIndex As New InternalConstantNumeric()

			'only used if offset property is true, variable must be accessible for all offset property = true
			Dim addBlock As New Add
			' This constant 1 is the offset added when OffsetValue is set.
			Dim objectIndexOffsetValue As New InternalConstantNumeric(1)

			' use the ValueProperty of the m_ObjectIndexConstant to ensure the link will be manually added otherwise the second read/writes will not display the link
			' as being in error when used (prop only used in CreateBlocks so no value change generated by it)
			m_ObjectIndexConstant.ValueProperty.AddLinkedProperty(objectIndexReaderIndex.ValueProperty)
			' use the ValueProperty of the m_RegisterIndexConstant to ensure the link will be manually added otherwise the second read/writes will not display the link
			' as being in error when used (prop only used in CreateBlocks so no value change generated by it)
			m_RegisterIndexConstant.ValueProperty.AddLinkedProperty(registerIndex.ValueProperty)

			' The object is written at ObjectIndex with WritePriority, using the MemoryElement
			' chosen on this block.
			Block.CreateLink(m_WritePriorityConstant.OutputPorts("Output"), m_ObjectWriter.InputPorts("Priority"))
			Block.CreateLink(objectIndexReaderIndex.OutputPorts("Output"), m_ObjectWriter.InputPorts("Number"))
			' The register is read at the packed module and register index.
			Block.CreateLink(registerIndex.OutputPorts("Output"), objectValue.InputPorts("Number"))

			If Me.OffsetValue Then
				' Register to object with offset: the register value plus 1 is written to the
				' object, so register value 2 becomes object state 3. This is the reverse of the
				' subtraction above.
				Block.CreateLink(objectValue.OutputPorts("Output"), addBlock.InputPorts(0))
				Block.CreateLink(objectIndexOffsetValue.OutputPorts(0), addBlock.InputPorts(1))
				Block.CreateLink(addBlock.OutputPorts(0), m_ObjectWriter.InputPorts("Input"))
			Else
				Block.CreateLink(objectValue.OutputPorts("Output"), m_ObjectWriter.InputPorts("Input"))
			End If

			m_ObjectWriter.Bounds = New Rectangle(708, 108, 180, 72)
			m_ObjectWriter.Name = "Write Object"

			m_WritePriorityConstant.Bounds = New Rectangle(84, 144, 96, 12)
			objectIndexReaderIndex.Bounds = New Rectangle(84, 132, 96, 12)
			objectIndexReaderIndex.Description = "ObjectNumber"
			objectValue.MemoryElement = IPMemoryElement.SmartVueRegister
			objectValue.Bounds = New Rectangle(216, 168, 180, 48)
			objectValue.Name = "Read Register"
			registerIndex.Bounds = New Rectangle(84, 192, 96, 12)

			addBlock.Location = New Point(516, 168)
			objectIndexOffsetValue.Location = New Point(444, 204)
			objectIndexOffsetValue.Width = 48

			' These blocks run only inside the conditional block. The conditional block is added
			' to the composition only when RegisterToObject is set, but its contents are built
			' every time.
			valueWriteCondition.Shapes.Add(m_ObjectWriter)
			valueWriteCondition.Shapes.Add(m_WritePriorityConstant)
			valueWriteCondition.Shapes.Add(objectIndexReaderIndex)
			valueWriteCondition.Shapes.Add(objectValue)
			valueWriteCondition.Shapes.Add(registerIndex)

			If OffsetValue Then
				valueWriteCondition.Shapes.Add(addBlock)
				valueWriteCondition.Shapes.Add(objectIndexOffsetValue)
			End If

		End Sub

		''' <summary>
		''' Creates a copy of the object.
		''' </summary>
		''' <returns>A copy of the object.</returns>
		Public Overrides Function Clone() As Shape
			' The new instance builds its inner blocks in its constructor before the properties
			' are copied.
			Dim clonedIPRemoteUnitAttributeBinder As New IPSmartVueRegisterToObjectBinder()
			CopyShapeProperties(clonedIPRemoteUnitAttributeBinder)
			Return clonedIPRemoteUnitAttributeBinder
		End Function

		''' <summary>
		''' Allows derived classes to provide specific changes when a property changes.
		''' </summary>
		''' <param name="prop">The property that changed.</param>
		''' <param name="oldValue">The property's old value.</param>
		''' <param name="newValue">The property's new value.</param>
		Protected Overrides Sub OnPropertyChanged(ByVal prop As ShapeProperty, ByVal oldValue As Object, ByVal newValue As Object)
			MyBase.OnPropertyChanged(prop, oldValue, newValue)
			' Only the offset and the direction change which inner blocks exist and how they link,
			' so only these two rebuild. The other setters push their values into the existing
			' constants, reader and writer.
			If prop Is OffsetValueProperty Then
				CreateBlocks()
			ElseIf prop Is BindingDirectionProperty Then
				CreateBlocks()
			End If
		End Sub

#End Region
	End Class
End Namespace
