' Supplies a property-grid converter that lists the project's SmartVue scene condition names, and
' a composite block that binds a BACnet object's memory element to a SmartVue register in one or
' both directions. The block keeps its settings in named shape properties and mirrors them into
' inner constant and reader/writer blocks that CreateBlocks wires together. Changing OffsetValue
' or BindingDirection rebuilds the whole inner graph. The other setters patch values into the
' existing inner blocks. Inner blocks are not serialized, so both constructors rebuild them from
' the stored property values.
Imports Braretix.Gpl.Model.Configuration.Bacnet
Imports Braretix.Gpl.Model.Compilation
Imports Braretix.Gpl.Model.Compilation.Bacnet
Imports System.ComponentModel
Imports Braretix.Gpl.Model.Configuration
Imports Braretix.Gpl.Model.Compilation.Plugin
Imports System.Drawing
Imports Braretix.Gpl.Model.CustomEnumerations
Imports Braretix.Gpl.Info.Hardware

Namespace Shapes.Blocks.Bacnet
    ''' <summary>
    ''' Lets a string property pick one of the project's SmartVue condition names from a dropdown.
    ''' </summary>
    Public Class BacnetSmartVueConditionConverter
        Inherits TypeConverter

        Public Overrides Function GetStandardValuesSupported(context As ITypeDescriptorContext) As Boolean
            Return True
        End Function

        ''' <summary>
        ''' When several shapes are selected, the grid passes an array as the instance, and only the
        ''' first shape's project supplies the list.
        ''' </summary>
        Public Overrides Function GetStandardValues(context As ITypeDescriptorContext) As StandardValuesCollection
            Dim shape As Shape

            If TypeOf context.Instance Is Array Then
                shape = CType(CType(context.Instance, Array).GetValue(0), Shape)
            Else
                shape = CType(context.Instance, Shape)
            End If

            Return New StandardValuesCollection(GetConditionNames(shape))
        End Function

        ''' <summary>
        ''' Returns an empty list when the shape has no project, no SmartVue resource or no scene
        ''' manager, so the dropdown is simply empty rather than failing.
        ''' </summary>
        Public Shared Function GetConditionNames(objectToEdit As Shape) As List(Of String)
            Dim result As New List(Of String)()

            If objectToEdit.Project Is Nothing Then
                Return result
            End If

            Dim resource = CType(objectToEdit.Project.ResourceManager.GetResourceInfo(GetType(SmartVueResource), 0, True), SmartVueResource)

            If resource Is Nothing Then
                Return result
            End If

            If resource.SceneManager Is Nothing Then
                Return result
            End If

            For Each condition In resource.SceneManager.Conditions
                ' Skips unnamed conditions and those with an Index of zero or below; duplicate
                ' names are kept as they are.
                If Not String.IsNullOrEmpty(condition.Name.Value) AndAlso condition.Index > 0 Then
                    result.Add(condition.Name.Value)
                End If
            Next

            ' Sorted with the default string comparison, so the dropdown order does not depend on
            ' the order of conditions in the scene manager.
            result.Sort()

            Return result
        End Function

        Public Overrides Function CanConvertFrom(context As ITypeDescriptorContext, sourceType As Type) As Boolean
            If sourceType Is GetType(String) Then
                Return True
            Else
                Return MyBase.CanConvertFrom(context, sourceType)
            End If
        End Function

        ''' <summary>
        ''' Strings are returned unchanged, so a typed name is accepted without being checked
        ''' against GetConditionNames.
        ''' </summary>
        Public Overrides Function ConvertFrom(context As ITypeDescriptorContext, culture As Globalization.CultureInfo, value As Object) As Object
            ' Support for string conversion like the ValueMap editor:
            If TypeOf value Is String Then
                Return value
            Else
                Return MyBase.ConvertFrom(context, culture, value)
            End If
        End Function

        Public Overrides Function ConvertTo(context As ITypeDescriptorContext, culture As Globalization.CultureInfo, value As Object, destinationType As Type) As Object
            If destinationType Is GetType(String) Then
                Return CStr(value)
            Else
                Return MyBase.ConvertTo(context, culture, value, destinationType)
            End If
        End Function

        ''' <summary>
        ''' True restricts the grid's dropdown to the listed names, although ConvertFrom still lets
        ''' any string through.
        ''' </summary>
        Public Overrides Function GetStandardValuesExclusive(context As ITypeDescriptorContext) As Boolean
            Return True
        End Function

    End Class


    ''' <summary>
    ''' Composite block whose child graph moves a value between a BACnet object and a SmartVue
    ''' register; the attributes tie it to the named platforms.
    ''' </summary>
    <Serializable(),
SinglePlatformRequirement("Bacnet"),
SinglePlatformRequirement("ComSensor"),
SinglePlatformRequirement("Debug")>
    Public Class BacnetSmartVueRegisterToObjectBinder
        Inherits CompositeBlock

#Region "Inner fields"

        ''' <summary>
        ''' Rebuilt by CreateBlocks after construction or deserialization and never persisted; the
        ''' property setters write through to these fields, so they must exist before any setter
        ''' runs.
        ''' </summary>
        <NonSerialized()>
        Private m_ObjectIndexConstant As InternalConstantNumeric
        ''' <summary>
        ''' Holds the packed register address: module index in the high 16 bits, register index in
        ''' the low 16 bits.
        ''' </summary>
        <NonSerialized()>
        Private m_RegisterIndexConstant As InternalConstantNumeric
        <NonSerialized()>
        Private m_WritePriorityConstant As InternalConstantNumeric

        ''' <summary>
        ''' Reads the configured BACnet element for the object-to-register path; the writer below
        ''' serves the register-to-object path inside the conditional block.
        ''' </summary>
        <NonSerialized()>
        Private m_ObjectReader As GenericMemoryElementReader
        <NonSerialized()>
        Private m_ObjectWriter As GenericMemoryElementWriter

#End Region

#Region "Overridable properties"

        Public Overrides ReadOnly Property ProgrammaticName As String
            Get
                Return "SmartVueRegisterObjectBinder"
            End Get
        End Property

        Public Overrides ReadOnly Property Category As BlockCategory
            Get
                Return BlockCategory.General
            End Get
        End Property

#End Region

#Region "Properties"

#Region "Bindable"
        ''' <summary>
        ''' Hidden from the grid; the typed wrappers below are edited instead, and they also push
        ''' values into the inner blocks.
        ''' </summary>
        <Browsable(False)>
        Public ReadOnly Property ObjectIndexProperty As IntegerProperty
            Get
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
        Public ReadOnly Property WritePriorityProperty As IntegerProperty
            Get
                Return CType(Properties("WritePriority"), IntegerProperty)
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
#End Region

#Region "Non-bindable"
        <Description("The zero-based index of the object."), DCCategory("General_CategoryAttribute_Design"), DefaultValue(0)>
        Public Property ObjectIndex As Integer
            Get
                Return CInt(ObjectIndexProperty.Value)
            End Get
            Set(value As Integer)
                ObjectIndexProperty.Value = value
                ' The inner copy of this constant inside the conditional block picks the value up
                ' through the linked property set in CreateBlocks.
                m_ObjectIndexConstant.SingleValue = CSng(value)
            End Set
        End Property

        <Description("The zero-based index of the SmartVue module."), DCCategory("General_CategoryAttribute_Design"), DefaultValue(0)>
        Public Property RegisterModuleIndex As Integer
            Get
                Return CInt(RegisterModuleIndexProperty.Value)
            End Get
            Set(value As Integer)
                RegisterModuleIndexProperty.Value = value
                ' And binds tighter than Or, so this keeps the low 16 register bits and replaces
                ' the high 16 bits. Example: packed 131077 (module 2, register 5) with new module
                ' 3 gives 5 Or 196608 = 196613.
                m_RegisterIndexConstant.SingleValue = CLng(m_RegisterIndexConstant.SingleValue) And &HFFFF& Or ((value And &HFFFF) << 16)
            End Set
        End Property

        <Description("The zero-based index of the SmartVue register."), DCCategory("General_CategoryAttribute_Design"), DefaultValue(0)>
        Public Property RegisterIndex As Integer
            Get
                Return CInt(RegisterIndexProperty.Value)
            End Get
            Set(value As Integer)
                RegisterIndexProperty.Value = value
                ' Keeps the high 16 module bits and replaces the low 16. Example: packed 131077
                ' (module 2, register 5) with new register 9 gives 131072 Or 9 = 131081. Values
                ' above 65535 keep only their low 16 bits.
                m_RegisterIndexConstant.SingleValue = CInt(m_RegisterIndexConstant.SingleValue) And &HFFFF0000 Or value And &HFFFF
            End Set
        End Property

        <Description("The priority used when writing the object."), DCCategory("General_CategoryAttribute_Design"), DefaultValue(14)>
        Public Property WritePriority As Integer
            Get
                Return CInt(WritePriorityProperty.Value)
            End Get
            Set(value As Integer)
                WritePriorityProperty.Value = value
                ' Feeds the Priority input of the object writer inside the conditional block.
                m_WritePriorityConstant.SingleValue = value
            End Set
        End Property

        <Description("The memory element of the object to read or write."), DCCategory("General_CategoryAttribute_Design"), DefaultValue(0)>
        Public Property MemoryElement As BacnetMemoryElement
            Get
                Return CType(CInt(MemoryElementProperty.Value), BacnetMemoryElement)
            End Get
            Set(value As BacnetMemoryElement)
                MemoryElementProperty.Value = value
                ' Reader and writer share one element, so both directions address the same part of
                ' the BACnet object.
                m_ObjectReader.MemoryElement = CInt(value)
                m_ObjectWriter.MemoryElement = CInt(value)
            End Set
        End Property

        ''' <summary>
        ''' False lets the block stand alone, since its inner graph takes every input from its own
        ''' constants.
        ''' </summary>
        Public Overrides ReadOnly Property RequiresAtLeastOneConnection As Boolean
            Get
                Return False
            End Get
        End Property


        <Description("Whether to offset by one the value of the register and object. Used to match the zero-based value of the SmartVue with one-based value of a BACnet multistate value."), DCCategory("General_CategoryAttribute_Design"), DefaultValue(False)>
        Public Property OffsetValue As Boolean
            Get
                Return CBool(OffsetValueProperty.Value)
            End Get
            Set(value As Boolean)
                ' Only stores the value; OnPropertyChanged then rebuilds the graph to add or drop
                ' the plus-one and minus-one blocks.
                OffsetValueProperty.Value = value
            End Set
        End Property

        <Description("The direction of the binding."), DCCategory("General_CategoryAttribute_Design"), DefaultValue(GetType(SmartVueRegisterBindingDirection), "Both")>
        Public Property BindingDirection As SmartVueRegisterBindingDirection
            Get
                Return CType(CInt(BindingDirectionProperty.Value), SmartVueRegisterBindingDirection)
            End Get
            Set(value As SmartVueRegisterBindingDirection)
                ' Only stores the value; OnPropertyChanged rebuilds the graph, because the
                ' direction decides which blocks and links exist.
                BindingDirectionProperty.Value = value
            End Set
        End Property

#End Region

#End Region

#Region "Constructors"

        Public Sub New()
            CreateBlocks()
        End Sub

        ''' <summary>
        ''' CreateBlocks runs after the base constructor because it reads the property values to
        ''' initialise the inner blocks; the NonSerialized fields would otherwise stay Nothing.
        ''' </summary>
        Protected Sub New(info As System.Runtime.Serialization.SerializationInfo, context As System.Runtime.Serialization.StreamingContext)
            MyBase.New(info, context)
            CreateBlocks()
        End Sub

#End Region

#Region "Overridable methods"

        ''' <summary>
        ''' Defaults match the DefaultValue attributes: write priority 14, and BindingDirection 3,
        ''' which the BindingDirection attribute names Both.
        ''' </summary>
        Protected Overrides Sub CreateProperties()

            Properties.Add(New IntegerProperty("ObjectIndex", 0, 0))
            Properties.Add(New IntegerProperty("RegisterModuleIndex", 0, 0))
            Properties.Add(New IntegerProperty("RegisterIndex", 0, 0))
            Properties.Add(New IntegerProperty("WritePriority", 14, 14))
            Properties.Add(New IntegerProperty("MemoryElement", 0, 0))
            Properties.Add(New BooleanProperty("OffsetValue", False, False))
            Properties.Add(New IntegerProperty("BindingDirection", 3, 3))

        End Sub

        ''' <summary>
        ''' Discards any previous children and builds a fresh graph from the current properties. It
        ''' runs on construction and whenever OffsetValue or BindingDirection changes, and each call
        ''' replaces every m_ field with new objects.
        ''' </summary>
        Private Sub CreateBlocks()
            Shapes.Clear()

            Dim writeRegisterClear As New GenericBacnetSmartVueRegister()
            m_ObjectReader = New GenericMemoryElementReader()
            m_ObjectWriter = New GenericMemoryElementWriter()
            m_ObjectIndexConstant = New InternalConstantNumeric()
            m_RegisterIndexConstant = New InternalConstantNumeric()
            m_WritePriorityConstant = New InternalConstantNumeric()

            ' Packs module and register into one number; e.g. module 1 and register 4 give 65536
            ' Or 4 = 65540.
            m_RegisterIndexConstant.SingleValue = ((RegisterModuleIndex And &HFFFF) << 16) Or (RegisterIndex And &HFFFF)
            m_ObjectReader.MemoryElement = MemoryElement
            m_ObjectWriter.MemoryElement = MemoryElement
            m_WritePriorityConstant.SingleValue = WritePriority
            m_ObjectIndexConstant.SingleValue = ObjectIndex

            Dim registerConditional As New SimpleConditionalBlock()
            Dim registerWriter As New GenericMemoryElementWriter()
            Dim registerReader As New GenericMemoryElementReader()

            Dim subtract As New Subtract()
            Dim constantOne As New InternalConstantNumeric(1)

            ' Object-to-register path: read the BACnet object at ObjectIndex and write its value
            ' to the SmartVue register element at the packed address.
            If (BindingDirection And SmartVueRegisterBindingDirection.ObjectToRegister) = SmartVueRegisterBindingDirection.ObjectToRegister Then
                Block.CreateLink(m_ObjectIndexConstant.OutputPorts("Output"), m_ObjectReader.InputPorts("Number"))
                Block.CreateLink(m_RegisterIndexConstant.OutputPorts("Output"), registerWriter.InputPorts("Number"))

                ' BACnet multistate values start at one and SmartVue values at zero, so the object
                ' value minus one is written; e.g. object state 3 becomes register value 2.
                If OffsetValue Then
                    Block.CreateLink(m_ObjectReader.OutputPorts("Output"), subtract.InputPorts(0))
                    Block.CreateLink(constantOne.OutputPorts(0), subtract.InputPorts(1))
                    Block.CreateLink(subtract.OutputPorts(0), registerWriter.InputPorts("Input"))
                Else
                    Block.CreateLink(m_ObjectReader.OutputPorts("Output"), registerWriter.InputPorts("Input"))
                End If
            End If

            ' Register-to-object path: the SmartVueRegisterUpdate element, read at the packed
            ' address, drives the conditional block's Enabled input, so that reader's output gates
            ' the blocks inside the conditional.
            If (BindingDirection And SmartVueRegisterBindingDirection.RegisterToObject) = SmartVueRegisterBindingDirection.RegisterToObject Then
                Block.CreateLink(registerReader.OutputPorts("Output"), registerConditional.InputPorts("Enabled"))
                Block.CreateLink(m_RegisterIndexConstant.OutputPorts("Output"), registerReader.InputPorts("Number"))
            End If

            ' Fixed editor layout for the child blocks; positions do not affect the data flow.
            registerConditional.PageSize = New Size(1100, 850)
            registerConditional.Bounds = New Rectangle(672, 312, 204, 48)
            registerConditional.Name = "Write Object If Register Update"
            m_ObjectReader.Bounds = New Rectangle(192, 192, 180, 48)
            m_ObjectReader.Name = "Read Object"
            m_ObjectIndexConstant.Bounds = New Rectangle(48, 216, 60, 12)
            registerWriter.MemoryElement = BacnetMemoryElement.SmartVueRegister
            registerWriter.Bounds = New Rectangle(672, 132, 204, 72)
            registerWriter.Name = "Write Register"
            registerReader.MemoryElement = BacnetMemoryElement.SmartVueRegisterUpdate
            registerReader.Bounds = New Rectangle(192, 312, 180, 48)
            registerReader.Name = "Read Register Update"
            m_RegisterIndexConstant.Bounds = New Rectangle(48, 156, 60, 12)
            subtract.Location = New Point(504, 192)

            constantOne.Location = New Point(420, 228)
            constantOne.Width = 48

            ' Blocks join Shapes only for enabled directions; unused blocks are still created and
            ' configured but stay out of the graph.
            If (BindingDirection And SmartVueRegisterBindingDirection.ObjectToRegister) = SmartVueRegisterBindingDirection.ObjectToRegister Then
                If OffsetValue Then
                    Shapes.Add(subtract)
                    Shapes.Add(constantOne)
                End If

                Shapes.Add(m_ObjectIndexConstant)

                Shapes.Add(m_ObjectReader)
                Shapes.Add(registerWriter)
            End If

            If (BindingDirection And SmartVueRegisterBindingDirection.RegisterToObject) = SmartVueRegisterBindingDirection.RegisterToObject Then
                Shapes.Add(registerReader)
                Shapes.Add(registerConditional)
            End If

            ' The packed register constant serves both paths, so it is added once when any
            ' direction is set.
            If BindingDirection <> 0 Then
                Shapes.Add(m_RegisterIndexConstant)
            End If

            ' Children of the conditional block: they read the register value and write it to the
            ' object at ObjectIndex with WritePriority.
            Dim objectIndexConstant As New InternalConstantNumeric
            Dim objectReader As New GenericMemoryElementReader
            Dim registerIndexConstant As New InternalConstantNumeric
            Dim adder As New Add()
            Dim constantOneAdd As New InternalConstantNumeric(1)


            ' The inner constants are linked to the outer ones because the ObjectIndex,
            ' RegisterIndex and RegisterModuleIndex setters only update m_ObjectIndexConstant and
            ' m_RegisterIndexConstant.
            m_ObjectIndexConstant.ValueProperty.AddLinkedProperty(objectIndexConstant.ValueProperty)
            m_RegisterIndexConstant.ValueProperty.AddLinkedProperty(registerIndexConstant.ValueProperty)

            Block.CreateLink(m_WritePriorityConstant.OutputPorts("Output"), m_ObjectWriter.InputPorts("Priority"))
            Block.CreateLink(objectIndexConstant.OutputPorts("Output"), m_ObjectWriter.InputPorts("Number"))
            Block.CreateLink(registerIndexConstant.OutputPorts("Output"), objectReader.InputPorts("Number"))

            ' Reverses the object-to-register offset; e.g. register value 2 becomes object state
            ' 3.
            If OffsetValue Then
                Block.CreateLink(objectReader.OutputPorts("Output"), adder.InputPorts(0))
                Block.CreateLink(constantOneAdd.OutputPorts(0), adder.InputPorts(1))
                Block.CreateLink(adder.OutputPorts(0), m_ObjectWriter.InputPorts("Input"))
            Else
                Block.CreateLink(objectReader.OutputPorts("Output"), m_ObjectWriter.InputPorts("Input"))
            End If

            m_ObjectWriter.Bounds = New Rectangle(708, 108, 180, 72)
            m_ObjectWriter.Name = "Write Object"
            m_WritePriorityConstant.Bounds = New Rectangle(84, 144, 96, 12)

            objectIndexConstant.Bounds = New Rectangle(84, 132, 96, 12)
            objectIndexConstant.Description = "ObjectNumber"
            ' Reads the register value itself, unlike the outer reader, which reads the update
            ' element that gates the conditional.
            objectReader.MemoryElement = BacnetMemoryElement.SmartVueRegister
            objectReader.Bounds = New Rectangle(216, 168, 180, 48)
            objectReader.Name = "Read Register"
            registerIndexConstant.Bounds = New Rectangle(84, 192, 96, 12)

            adder.Location = New Point(516, 168)

            constantOneAdd.Location = New Point(444, 204)
            constantOneAdd.Width = 48

            ' These children are built and placed in the conditional on every rebuild, but the
            ' conditional joins the graph only when RegisterToObject is set.
            registerConditional.Shapes.Add(m_ObjectWriter)
            registerConditional.Shapes.Add(m_WritePriorityConstant)
            registerConditional.Shapes.Add(objectIndexConstant)
            registerConditional.Shapes.Add(objectReader)
            registerConditional.Shapes.Add(registerIndexConstant)

            If OffsetValue Then
                registerConditional.Shapes.Add(adder)
                registerConditional.Shapes.Add(constantOneAdd)
            End If

        End Sub

        ''' <summary>
        ''' The new instance builds its default inner graph in its constructor, and
        ''' CopyShapeProperties then copies the property values onto it.
        ''' </summary>
        Public Overrides Function Clone() As Shape
            Dim newObject As New BacnetSmartVueRegisterToObjectBinder()
            CopyShapeProperties(newObject)
            Return newObject
        End Function

        ''' <summary>
        ''' Only these two properties change the shape of the graph; the other setters patch the
        ''' existing inner blocks directly and need no rebuild.
        ''' </summary>
        Protected Overrides Sub OnPropertyChanged(prop As ShapeProperty, oldValue As Object, newValue As Object)
            MyBase.OnPropertyChanged(prop, oldValue, newValue)

            If prop Is OffsetValueProperty Then
                CreateBlocks()
            ElseIf prop Is BindingDirectionProperty Then
                CreateBlocks()
            End If
        End Sub

#End Region

    End Class
End Namespace
