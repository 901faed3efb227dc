' Builds a composite block that keeps an object's memory element and a SmartVue register in step,
' in one or both directions as chosen by BindingDirection. CreateBlocks discards the inner shapes
' and wires new reader, writer, constant and arithmetic blocks from the current property values;
' OnPropertyChanged reruns it when OffsetValue, BindingDirection or MemoryElement change. The
' index setters instead patch the live constant blocks held in the NonSerialized fields, so
' CreateBlocks must have built those fields first. Object-to-register copies are wired directly,
' while register-to-object writes sit inside a conditional block enabled by a register-update
' reader.
Imports System.Drawing
Imports System.Runtime.Serialization
Imports Braretix.Gpl.Model.CustomEnumerations
Imports Braretix.Gpl.Model.Configuration.ShortStack
Imports System.ComponentModel
Imports Braretix.Gpl.Model.Compilation.ShortStack

Namespace Shapes.Blocks.ShortStack

    ''' <summary>
    ''' Custom block used to bind a Read-Only object's value to a SmartVue's register
    ''' </summary>
    ''' <remarks></remarks>
    <Serializable>
    <SinglePlatformRequirement("Debug")>
    Public Class ShortStackSmartVueRegisterToObjectBinder
        Inherits CompositeBlock

        ''' <summary>
        ''' Holds the object number that feeds the object reader and, through a linked property, the
        ''' object writer; for network-variable elements it holds the index shifted right by 11.
        ''' </summary>
        <NonSerialized>
        Private m_ObjectIndexConstant As InternalConstantNumeric
        ''' <summary>
        ''' Carries the low 11 bits of ObjectIndex as a field number; it stays Nothing until
        ''' CreateBlocks runs with a network-variable memory element.
        ''' </summary>
        <NonSerialized>
        Private m_NvFieldIndexConstant As InternalConstantNumeric

        ''' <summary>
        ''' A constant representing the index of the module into the upper 16 bits of the constant and the index of the 
        ''' register into the lower 16 bits.
        ''' </summary>
        ''' <remarks></remarks>
        <NonSerialized>
        Private m_RegisterIndexConstant As InternalConstantNumeric

        ''' <summary>
        ''' Reader and writer are replaced by their network-variable variants when the memory
        ''' element is a network-variable input or output value; none of these fields is serialized,
        ''' so CreateBlocks rebuilds them in both constructors.
        ''' </summary>
        <NonSerialized>
        Private m_ObjectReader As GenericMemoryElementReader

        <NonSerialized>
        Private m_ObjectWriter As GenericMemoryElementWriter

        Public Overrides ReadOnly Property ProgrammaticName As String
            Get
                ' A fixed name string that does not depend on any resource.
                Return "SmartVueRegisterObjectBinder"
            End Get
        End Property

        Protected Overrides Function InternalGetImage() As System.Drawing.Image
            ' This block supplies no image.
            Return Nothing
        End Function

        Public Overrides ReadOnly Property Category As BlockCategory
            Get
                Return BlockCategory.General
            End Get
        End Property

        <Browsable(False)>
        Public ReadOnly Property ObjectIndexProperty As IntegerProperty
            Get
                ' Each property accessor fetches its property by the name registered in
                ' CreateProperties.
                Return CType(Properties("ObjectIndex"), IntegerProperty)
            End Get
        End Property

        <Browsable(False)>
        Public ReadOnly Property RegisterModuleIndexProperty As IntegerProperty
            Get
                Return CType(Properties("RegisterModuleIndex"), IntegerProperty)
            End Get
        End Property

        <Browsable(False)>
        Public ReadOnly Property RegisterIndexProperty As IntegerProperty
            Get
                Return CType(Properties("RegisterIndex"), IntegerProperty)
            End Get
        End Property

        <Browsable(False)>
        Public ReadOnly Property MemoryElementProperty As IntegerProperty
            Get
                Return CType(Properties("MemoryElement"), IntegerProperty)
            End Get
        End Property

        Public ReadOnly Property OffsetValueProperty As BooleanProperty
            Get
                Return CType(Properties("OffsetValue"), BooleanProperty)
            End Get
        End Property

        Public ReadOnly Property BindingDirectionProperty As IntegerProperty
            Get
                Return CType(Properties("BindingDirection"), IntegerProperty)
            End Get
        End Property

        <Description("The zero-based index of the object."), DCCategory("General_CategoryAttribute_Design"), DefaultValue(0)>
        Public Property ObjectIndex As Integer
            Get
                Return CType(Me.ObjectIndexProperty.Value, Integer)
            End Get
            Set(ByVal Value As Integer)
                Me.ObjectIndexProperty.Value = Value
                ' Once a field constant exists, the index is split so that the bits above 11 give
                ' the object and the low 11 bits give the field; for example, 4099 gives object 2
                ' (4099 >> 11) and field 3 (4099 And 2047). A field value of 2047 leaves the field
                ' constant unchanged.
                If m_NvFieldIndexConstant IsNot Nothing Then
                    m_ObjectIndexConstant.SingleValue = Value >> 11
                    If (Value And 2047) <> 2047 Then
                        m_NvFieldIndexConstant.SingleValue = Value And 2047
                    End If
                Else
                    ' Without a field constant, the whole index is used as the object number.
                    m_ObjectIndexConstant.SingleValue = Value
                End If
            End Set
        End Property

        <Description("The zero-based index of the SmartVue module."), DCCategory("General_CategoryAttribute_Design"), DefaultValue(0)>
        Public Property RegisterModuleIndex As Integer
            Get
                Return CType(Me.RegisterModuleIndexProperty.Value, Integer)
            End Get
            Set(ByVal Value As Integer)
                Me.RegisterModuleIndexProperty.Value = Value
                ' Keeps the low 16 bits (the register) and replaces the high 16 bits with the
                ' module index; for example, module 2 over register 5 gives 2 << 16 Or 5 = 131077.
                m_RegisterIndexConstant.SingleValue = CLng(m_RegisterIndexConstant.SingleValue) And UShort.MaxValue Or ((Value And UShort.MaxValue) << 16)
            End Set
        End Property

        <Description("The zero-based index of the SmartVue register."), DCCategory("General_CategoryAttribute_Design"), DefaultValue(0)>
        Public Property RegisterIndex As Integer
            Get
                Return CType(Me.RegisterIndexProperty.Value, Integer)
            End Get
            Set(ByVal Value As Integer)
                Me.RegisterIndexProperty.Value = Value
                ' Keeps the high 16 bits (the module) through the &HFFFF0000 mask and replaces the
                ' low 16 bits with the register index.
                m_RegisterIndexConstant.SingleValue = CInt(m_RegisterIndexConstant.SingleValue) And &HFFFF0000 Or (Value And UShort.MaxValue)
            End Set
        End Property

        <Description("The memory element of the object to read or write."), DCCategory("General_CategoryAttribute_Design"), DefaultValue(0)>
        Public Property MemoryElement As ShortStackMemoryElement
            Get
                Return CType(Me.MemoryElementProperty.Value, ShortStackMemoryElement)
            End Get
            Set(ByVal Value As ShortStackMemoryElement)
                Me.MemoryElementProperty.Value = Value
                ' Pushes the element code into the current reader and writer; whether the
                ' network-variable variants are needed is decided only when CreateBlocks runs
                ' again.
                m_ObjectReader.MemoryElement = CInt(Value)
                m_ObjectWriter.MemoryElement = CInt(Value)
            End Set
        End Property

        Public Overrides ReadOnly Property RequiresAtLeastOneConnection As Boolean
            Get
                ' The block may stand alone without any connection.
                Return False
            End Get
        End Property

        <Description("Whether to offset by one the value of the register and object. Used to match the zero-based value of the SmartVue with one-based value of a ShortStack multistate value."), DCCategory("General_CategoryAttribute_Design"), DefaultValue(False)>
        Public Property OffsetValue As Boolean
            Get
                ' When this is set, one is subtracted on the object-to-register path and added
                ' back on the register-to-object path, so an object value of 3 is written to the
                ' register as 2, and a register value of 2 is written back to the object as 3.
                Return CType(Me.OffsetValueProperty.Value, Boolean)
            End Get
            Set(ByVal value As Boolean)
                Me.OffsetValueProperty.Value = value
            End Set
        End Property

        <Description("The direction of the binding."), DCCategory("General_CategoryAttribute_Design"), DefaultValue(GetType(SmartVueRegisterBindingDirection), "Both")>
        Public Property BindingDirection As SmartVueRegisterBindingDirection
            Get
                ' Treated as bit flags: CreateBlocks tests ObjectToRegister and RegisterToObject
                ' separately with And. The property starts at 3, the value the attribute calls
                ' Both.
                Return CType(Me.BindingDirectionProperty.Value, SmartVueRegisterBindingDirection)
            End Get
            Set(ByVal Value As SmartVueRegisterBindingDirection)
                Me.BindingDirectionProperty.Value = Value
            End Set
        End Property

        Public Sub New()
            MyBase.New()
            CreateBlocks()
        End Sub

        Protected Sub New(ByVal info As SerializationInfo, ByVal context As StreamingContext)
            MyBase.New(info, context)
            ' Inner blocks are rebuilt from the restored property values, because every
            ' inner-block field is NonSerialized.
            CreateBlocks()
        End Sub

        Protected Overrides Sub CreateProperties()
            ' All indexes start at 0, offsetting is off, and BindingDirection starts at 3.
            MyBase.Properties.Add(New IntegerProperty("ObjectIndex", 0, 0))
            MyBase.Properties.Add(New IntegerProperty("RegisterModuleIndex", 0, 0))
            MyBase.Properties.Add(New IntegerProperty("RegisterIndex", 0, 0))
            MyBase.Properties.Add(New IntegerProperty("MemoryElement", 0, 0))
            MyBase.Properties.Add(New BooleanProperty("OffsetValue", False, False))
            MyBase.Properties.Add(New IntegerProperty("BindingDirection", 3, 3))
        End Sub

        Private Sub CreateBlocks()

            'Remove all shapes
            Me.Shapes.Clear()
            ' This is the number that feeds the object constant; it differs from ObjectIndex only
            ' in network-variable mode.
            Dim iObjectIndex = Me.ObjectIndex
            If Me.MemoryElement = ShortStackMemoryElement.NetworkVariableInputValue OrElse Me.MemoryElement = ShortStackMemoryElement.NetworkVariableOutputValue Then
                m_ObjectReader = New GenericNetworkVariableMemoryElementReader
                m_ObjectWriter = New GenericNetworkVariableMemoryElementWriter
                m_NvFieldIndexConstant = New InternalConstantNumeric With {
                    .Bounds = New Rectangle(48, 228, 60, 12)
                }
                ' Same split as in the ObjectIndex setter: the high bits select the object and the
                ' low 11 bits the field. A field value of 2047 leaves the new field constant
                ' without an assigned value.
                iObjectIndex = Me.ObjectIndex >> 11
                If (Me.ObjectIndex And 2047) <> 2047 Then
                    m_NvFieldIndexConstant.SingleValue = Me.ObjectIndex And 2047
                End If
            Else
                m_ObjectReader = New GenericMemoryElementReader
                m_ObjectWriter = New GenericMemoryElementWriter
            End If
            m_ObjectIndexConstant = New InternalConstantNumeric With {
                .SingleValue = iObjectIndex
            }
            m_RegisterIndexConstant = New InternalConstantNumeric With {
                .SingleValue = (Me.RegisterModuleIndex And UShort.MaxValue) << 16 Or Me.RegisterIndex And UShort.MaxValue
            }

            m_ObjectReader.MemoryElement = CInt(Me.MemoryElement)
            m_ObjectWriter.MemoryElement = CInt(Me.MemoryElement)

            ' These shapes are created for every direction, but only those that the chosen
            ' direction needs are added to Me.Shapes below.
            Dim conditionalBlock As New SimpleConditionalBlock
            Dim registerWriter As New GenericMemoryElementWriter
            Dim registerUpdateReader As New GenericMemoryElementReader
            Dim subtractBlock As New Subtract
            Dim subtractConstant As New InternalConstantNumeric(1)
            ' Object-to-register path: the object is read at the object number, and its value,
            ' minus one when OffsetValue is on, is written into the register numbered by the
            ' packed constant.
            If (Me.BindingDirection And SmartVueRegisterBindingDirection.ObjectToRegister) = SmartVueRegisterBindingDirection.ObjectToRegister Then
                Block.CreateLink(m_ObjectIndexConstant.OutputPorts("Output"), m_ObjectReader.InputPorts("Number"))
                Block.CreateLink(m_RegisterIndexConstant.OutputPorts("Output"), registerWriter.InputPorts("Number"))
                If Me.MemoryElement = ShortStackMemoryElement.NetworkVariableInputValue OrElse Me.MemoryElement = ShortStackMemoryElement.NetworkVariableOutputValue Then
                    Block.CreateLink(m_NvFieldIndexConstant.OutputPorts("Output"), m_ObjectReader.InputPorts("FieldNumber"))
                End If
                If Me.OffsetValue Then
                    Block.CreateLink(m_ObjectReader.OutputPorts("Output"), subtractBlock.InputPorts(0))
                    Block.CreateLink(subtractConstant.OutputPorts(0), subtractBlock.InputPorts(1))
                    Block.CreateLink(subtractBlock.OutputPorts(0), registerWriter.InputPorts("Input"))
                Else
                    Block.CreateLink(m_ObjectReader.OutputPorts("Output"), registerWriter.InputPorts("Input"))
                End If
            End If
            ' Register-to-object path: a reader of the packed register number drives the Enabled
            ' input of the conditional block, whose inner shapes perform the write.
            If (Me.BindingDirection And SmartVueRegisterBindingDirection.RegisterToObject) = SmartVueRegisterBindingDirection.RegisterToObject Then
                Block.CreateLink(registerUpdateReader.OutputPorts("Output"), conditionalBlock.InputPorts("Enabled"))
                Block.CreateLink(m_RegisterIndexConstant.OutputPorts("Output"), registerUpdateReader.InputPorts("Number"))
            End If
            ' Layout only: the page size and the positions of the inner shapes, given as hex
            ' coordinates.
            conditionalBlock.PageSize = New Size(&H44C, &H352)
            conditionalBlock.Bounds = New Rectangle(&H2A0, &H138, &HCC, 48)
            conditionalBlock.Name = "Write Object If Register Update"
            m_ObjectReader.Bounds = New Rectangle(&HC0, &HC0, &HB4, 48)
            m_ObjectReader.Name = "Read Object"
            m_ObjectIndexConstant.Bounds = New Rectangle(48, 216, 60, 12)
            ' The register writer and the update reader use fixed memory element codes rather than
            ' the MemoryElement property.
            registerWriter.MemoryElement = &H53
            registerWriter.Bounds = New Rectangle(&H2A0, &H84, &HCC, 72)
            registerWriter.Name = "Write Register"
            registerUpdateReader.MemoryElement = &H6C
            registerUpdateReader.Bounds = New Rectangle(&HC0, &H138, &HB4, 48)
            registerUpdateReader.Name = "Read Register Update"
            m_RegisterIndexConstant.Bounds = New Rectangle(48, 156, 60, 12)
            subtractBlock.Location = New Point(&H1F8, &HC0)
            subtractConstant.Location = New Point(420, 228)
            subtractConstant.Width = 48
            ' Shapes are added under the same direction and network-variable conditions that were
            ' used for the links, so helpers left unlinked are not added.
            If (Me.BindingDirection And SmartVueRegisterBindingDirection.ObjectToRegister) = SmartVueRegisterBindingDirection.ObjectToRegister Then
                If Me.MemoryElement = ShortStackMemoryElement.NetworkVariableInputValue OrElse Me.MemoryElement = ShortStackMemoryElement.NetworkVariableOutputValue Then
                    Me.Shapes.Add(m_NvFieldIndexConstant)
                End If
                If Me.OffsetValue Then
                    Me.Shapes.Add(subtractBlock)
                    Me.Shapes.Add(subtractConstant)
                End If
                Me.Shapes.Add(m_ObjectIndexConstant)
                Me.Shapes.Add(m_ObjectReader)
                Me.Shapes.Add(registerWriter)
            End If
            If (Me.BindingDirection And SmartVueRegisterBindingDirection.RegisterToObject) = SmartVueRegisterBindingDirection.RegisterToObject Then
                Me.Shapes.Add(registerUpdateReader)
                Me.Shapes.Add(conditionalBlock)
            End If

            ' A nonzero direction converts to True, so the shared register constant is added when
            ' either direction flag is set.
            If Me.BindingDirection Then
                Me.Shapes.Add(m_RegisterIndexConstant)
            End If

            ' These shapes form the body of the conditional block; its two number constants are
            ' tied to the outer object and register constants through AddLinkedProperty instead of
            ' being wired by ports.
            Dim objectNumberConstant As New InternalConstantNumeric
            Dim registerReader As New GenericMemoryElementReader
            Dim registerNumberConstant As New InternalConstantNumeric
            Dim addBlock As New Add
            Dim addConstant As New InternalConstantNumeric(1)
            m_ObjectIndexConstant.ValueProperty.AddLinkedProperty(objectNumberConstant.ValueProperty)
            m_RegisterIndexConstant.ValueProperty.AddLinkedProperty(registerNumberConstant.ValueProperty)
            Block.CreateLink(objectNumberConstant.OutputPorts("Output"), m_ObjectWriter.InputPorts("Number"))
            Block.CreateLink(registerNumberConstant.OutputPorts("Output"), registerReader.InputPorts("Number"))
            ' In network-variable mode, a field-number constant inside the conditional block is
            ' tied to the outer field constant and feeds the writer's FieldNumber input.
            If Me.MemoryElement = ShortStackMemoryElement.NetworkVariableInputValue OrElse Me.MemoryElement = ShortStackMemoryElement.NetworkVariableOutputValue Then
                Dim fieldNumberConstant As New InternalConstantNumeric
                fieldNumberConstant.Bounds = New Rectangle(&H240, &HA8, &H60, 12)
                m_NvFieldIndexConstant.ValueProperty.AddLinkedProperty(fieldNumberConstant.ValueProperty)
                Block.CreateLink(fieldNumberConstant.OutputPorts("Output"), m_ObjectWriter.InputPorts("FieldNumber"))
                conditionalBlock.Shapes.Add(fieldNumberConstant)
            End If
            ' Adds one to the register value before writing the object, which undoes the
            ' subtraction made on the other path.
            If Me.OffsetValue Then
                Block.CreateLink(registerReader.OutputPorts("Output"), addBlock.InputPorts(0))
                Block.CreateLink(addConstant.OutputPorts(0), addBlock.InputPorts(1))
                Block.CreateLink(addBlock.OutputPorts(0), m_ObjectWriter.InputPorts("Input"))
            Else
                Block.CreateLink(registerReader.OutputPorts("Output"), m_ObjectWriter.InputPorts("Input"))
            End If

            m_ObjectWriter.Bounds = New Rectangle(&H2C4, &H6C, &HB4, 72)
            m_ObjectWriter.Name = "Write Object"
            objectNumberConstant.Bounds = New Rectangle(84, 132, 96, 12)
            objectNumberConstant.Description = "ObjectNumber"
            ' Reads the register with the same fixed element code that the register writer uses.
            registerReader.MemoryElement = &H53
            registerReader.Bounds = New Rectangle(&HD8, 168, &HB4, 48)
            registerReader.Name = "Read Register"
            registerNumberConstant.Bounds = New Rectangle(84, 192, 96, 12)
            addBlock.Location = New Point(&H204, 168)
            addConstant.Location = New Point(444, &HCC)
            addConstant.Width = 48
            ' The body is filled for every direction; without RegisterToObject the conditional
            ' block itself is not added, so its body goes unused.
            conditionalBlock.Shapes.Add(m_ObjectWriter)
            conditionalBlock.Shapes.Add(objectNumberConstant)
            conditionalBlock.Shapes.Add(registerReader)
            conditionalBlock.Shapes.Add(registerNumberConstant)
            If Me.OffsetValue Then
                conditionalBlock.Shapes.Add(addBlock)
                conditionalBlock.Shapes.Add(addConstant)
            End If
        End Sub

        Public Overrides Function Clone() As Shape
            ' The constructor builds inner blocks from the default properties; CopyShapeProperties
            ' then transfers the values.
            Dim block As New ShortStackSmartVueRegisterToObjectBinder
            MyBase.CopyShapeProperties(block)
            Return block
        End Function

        Protected Overrides Sub OnPropertyChanged(ByVal prop As ShapeProperty, ByVal oldValue As Object, ByVal newValue As Object)
            MyBase.OnPropertyChanged(prop, oldValue, newValue)
            ' Only these three properties change which blocks and links exist, so only they
            ' trigger a full rebuild; index changes are applied in place by their setters.
            If prop Is Me.OffsetValueProperty Then
                CreateBlocks()
            ElseIf prop Is Me.BindingDirectionProperty Then
                CreateBlocks()
            ElseIf prop Is Me.MemoryElementProperty Then
                CreateBlocks()
            End If
        End Sub

    End Class

End Namespace
