Imports System.ComponentModel
Imports System.Drawing
Imports System.Linq
Imports System.Runtime.Serialization
Imports Braretix.Gpl.Model.Configuration.IP
Imports Braretix.Gpl.Model.Configuration.Common

Namespace Shapes.Blocks.IP


    ''' <summary>
    ''' Smart Vue sensor decoder block
    ''' </summary>
    <Serializable()>
    <SinglePlatformRequirement("IP")> _
    <SinglePlatformRequirement("Template:SmartVueModule")> _
    <ContextualHelp(ContextualHelpId.IPSmartSensorCondition)>
    Public Class IPSmartVueCondition

        Inherits CollapsibleBlock
        Implements ILimitedResource

#Region "Definitions"

        ''' <summary>
        ''' Gets the programmatic name of the shape.
        ''' </summary>
        ''' <value>
        ''' The programmatic name of the shape.
        ''' </value>
        Public Overrides ReadOnly Property ProgrammaticName As String
            Get
                ' Without a project the name carries no number. Index is zero-based but shown
                ' one-based, so Index 2 gives "ComSensor 3 Condition".
                If Project Is Nothing Then
                    Return "ComSensor Condition"
                Else
                    Return "ComSensor " & (Index + 1) & " Condition"
                End If
            End Get
        End Property

        ''' <summary>
        ''' Gets the image of the shape.
        ''' </summary>
        ''' <returns>
        ''' The image of the shape.
        ''' </returns>
        Protected Overrides Function InternalGetImage() As Image
            Return GetBlockImage("SmartSensorInput")
        End Function

        ''' <summary>
        ''' Gets the category of the block
        ''' </summary>
        ''' <value>
        ''' The category of the block.
        ''' </value>
        Public Overrides ReadOnly Property Category As BlockCategory
            Get
                Return BlockCategory.SmartSensor
            End Get
        End Property

#Region "Properties"

        ''' <summary>
        ''' Gets the index property
        ''' </summary>
        ''' <value>
        ''' The index property.
        ''' </value>
        <Browsable(False)>
        Public ReadOnly Property IndexProperty As LimitedResourceProperty Implements ILimitedResource.IndexProperty
            Get
                ' The key must match the name used in CreateProperties, or the lookup finds no
                ' property.
                Return Properties("ModuleIndex")
            End Get
        End Property

        ''' <summary>
        ''' Gets or sets the index of the module
        ''' </summary>
        ''' <value>
        ''' The index of the module.
        ''' </value>
        <Browsable(False)>
        Public Property Index() As Integer Implements ILimitedResource.Index
            Get
                Return CInt(IndexProperty.Value)
            End Get
            Set(ByVal value As Integer)
                IndexProperty.Value = value
            End Set
        End Property

        ''' <summary>
        ''' This type is passed to the ModuleIndex property when properties are created. Because it
        ''' is Overridable, a derived block can change the resource kind that the index refers to.
        ''' </summary>
        Public Overridable ReadOnly Property ResourceType As Type _
            Implements ILimitedResource.ResourceType
            Get
                Return GetType(IPSmartVueModuleResource)
            End Get
        End Property

        ''' <summary>
        ''' Gets the condition property.
        ''' </summary>
        <Browsable(False)>
        Public ReadOnly Property ConditionProperty As StringProperty
            Get
                ' The key must match the name used in CreateProperties, or the lookup finds no
                ' property.
                Return Properties("Condition")
            End Get
        End Property

        ''' <summary>
        ''' Gets or sets the condition name
        ''' </summary>
        <Description("The name of the condition to use."), _
        DCCategory("General_CategoryAttribute_Design")> _
        <DefaultValue("")> _
        <TypeConverter(GetType(IPSmartVueConditionConverter))> _
        <CompilationTrigger()>
        Public Property Condition As String
            Get
                Return CStr(ConditionProperty.Value)
            End Get
            Set(ByVal value As String)
                ConditionProperty.Value = value
            End Set
        End Property

#End Region

#Region "Ports"

        ''' <summary>
        ''' Gets the input input port.
        ''' </summary>
        <Browsable(False)>
        Public ReadOnly Property InputInput() As InputPort
            Get
                Return InputPorts("Input")
            End Get
        End Property

        ''' <summary>
        ''' Gets the output output port.
        ''' </summary>
        <Browsable(False)>
        Public ReadOnly Property OutOutput() As OutputPort
            Get
                Return OutputPorts("Output")
            End Get
        End Property

#End Region

#End Region

#Region "Ctor"

        ''' <summary>
        ''' Create a new instance of the class.
        ''' </summary>
        Public Sub New()
            MyBase.New()

            Width = 132
            CreatePorts()
            ' A new block starts at module index 0, which a project shows as "ComSensor 1
            ' Condition".
            Index = 0

        End Sub

        ''' <summary>
        ''' Create a new instance of the class.
        ''' </summary>
        ''' <param name="info">serialization info</param>
        ''' <param name="context">steaming context</param>
        Protected Sub New(ByVal info As SerializationInfo, ByVal context As StreamingContext)
            MyBase.New(info, context)

            ' Ports are created in both constructors, so a deserialized block has the same Input
            ' and Output ports as a new one.
            CreatePorts()

        End Sub

#End Region

#Region "Private Methods"

        ''' <summary>
        ''' Creates the properties.
        ''' </summary>
        Protected Overrides Sub CreateProperties()
            MyBase.CreateProperties()

            Properties.Add(New LimitedResourceProperty("ModuleIndex", ResourceType))
            ' Order matters here: IndexProperty looks up "ModuleIndex" by key, so that property
            ' must be added before this line.
            IndexProperty.DisableResourceManagement = True
            Properties.Add(New StringProperty("Condition", String.Empty))

        End Sub

        ''' <summary>
        ''' Creates the ports.
        ''' </summary>
        Private Sub CreatePorts()

            InputPorts.Add(New InputPort(Me, "Input", PortType.General, False, 1))
            OutputPorts.Add(New OutputPort(Me, "Output", PortType.General, False))

        End Sub

        ''' <summary>
        ''' Clones this shape.
        ''' </summary>
        ''' <returns>
        ''' The cloned shape.
        ''' </returns>
        Public Overrides Function Clone() As Shape

            Dim block As New IPSmartVueCondition()
            ' The clone is built with the parameterless constructor, so it has its own ports and a
            ' starting index of 0 before CopyShapeProperties runs.
            CopyShapeProperties(block)
            Return block

        End Function

        ''' <summary>
        ''' Gives derived classes the opportunity to 
        ''' add various post processing to a property change.
        ''' </summary>
        ''' <param name="prop">property being changed</param>
        ''' <param name="oldValue">old value</param>
        ''' <param name="newValue">new value</param>
        Protected Overrides Sub OnPropertyChanged(ByVal prop As ShapeProperty, ByVal oldValue As Object, ByVal newValue As Object)
            MyBase.OnPropertyChanged(prop, oldValue, newValue)

            ' An empty condition leaves the block's name as it was, so clearing the selection
            ' keeps the last chosen name. The base handler runs first, before the name is updated.
            If prop Is ConditionProperty AndAlso Not String.IsNullOrEmpty(Condition) Then
                Name = Condition
            End If

        End Sub

#End Region

    End Class


    ''' <summary>
    ''' This converter supplies the project's scene condition names for the Condition property of
    ''' both the condition block and the selector.
    ''' </summary>
    Public Class IPSmartVueConditionConverter

        Inherits TypeConverter

#Region "Overrides"

        ''' <summary>
        ''' Determines if standard values are supported.
        ''' </summary>
        ''' <param name="context">descriptor context</param>
        ''' <returns>
        ''' True if standard values are supported.
        ''' </returns>
        Public Overrides Function GetStandardValuesSupported(ByVal context As ITypeDescriptorContext) As Boolean

            ' Returning True makes the property grid show a dropdown filled from
            ' GetStandardValues.
            Return True

        End Function

        ''' <summary>
        ''' Gets the standard values for the Condition property.
        ''' </summary>
        ''' <param name="context">context</param>
        ''' <returns>
        ''' The standard values.
        ''' </returns>
        Public Overrides _
                Function GetStandardValues(ByVal context As ITypeDescriptorContext) _
                As StandardValuesCollection

            Dim obj As Shape
            ' With several blocks selected in the property grid, context.Instance is an array, and
            ' only the first shape's project supplies the names.
            Dim ary As Array = TryCast(context.Instance, Array)

            If ary IsNot Nothing Then
                obj = CType(ary.GetValue(0), Shape)
            Else
                obj = CType(context.Instance, Shape)
            End If

            ' Now find the applicable options.
            Return New StandardValuesCollection(GetConditionNames(obj))

        End Function

#End Region

#Region "Public Methods"

        ''' <summary>
        ''' Gets the condition names
        ''' </summary>
        ''' <param name="objectToEdit">shape</param>
        ''' <returns>
        ''' The list of condition names.
        ''' </returns>
        Public Shared Function GetConditionNames(ByVal objectToEdit As Shape) As List(Of String)

            Dim lst As New List(Of String)
            If objectToEdit.Project IsNot Nothing Then
                ' The list comes back empty, never Nothing, when the shape has no project or no
                ' scene configuration resource is returned. The dropdown then shows no choices.
                Dim res = CType(objectToEdit.Project.ResourceManager.CreateNextResource(GetType(IPSmartVueSceneConfigurationResource), Nothing), IPSmartVueSceneConfigurationResource)
                If res IsNot Nothing Then
                    For Each c As SmartVueCondition In res.SceneManager.Conditions
                        ' Conditions with an empty name or an index of zero or below never reach
                        ' the dropdown, so they cannot be picked. Duplicate names are kept, so the
                        ' same name can appear twice.
                        If Not String.IsNullOrEmpty(c.Name.Value) AndAlso c.Index > 0 Then
                            lst.Add(c.Name.Value)
                        End If
                    Next
                    ' Sort uses the default string comparer, which is culture-sensitive. For
                    ' example, "Exit", "door", "Alarm" become "Alarm", "door", "Exit", with case
                    ' not ranking ahead of letters.
                    lst.Sort()
                End If
            End If
            Return lst

        End Function

        ''' <summary>
        ''' Returns whether the <see cref="TypeConverter"/> supports this instance being converted
        ''' to <paramref name="sourceType"/>.
        ''' </summary>
        ''' <param name="context">An <see cref="ITypeDescriptorContext"/> that provides
        ''' a format context.</param>
        ''' <param name="sourceType">A <see cref="Type"/> that represents the type you want to
        ''' convert from.</param>
        ''' <returns>True if this <see cref="TypeConverter"/> supports this instance being converted
        ''' to <paramref name="sourceType"/>.</returns>
        Public Overrides Function CanConvertFrom(ByVal context As ITypeDescriptorContext, ByVal sourceType As Type) As Boolean

            If (sourceType Is GetType(String)) Then
                Return True
            End If
            Return MyBase.CanConvertFrom(context, sourceType)

        End Function

        ''' <summary>
        ''' Converts the given object to the type of this converter, using the specified context and culture information.
        ''' </summary>
        ''' <param name="context">An <see cref="ITypeDescriptorContext"/> that provides a format context.</param>
        ''' <param name="culture">The <see cref="CultureInfo"/> to use as the current culture.</param>
        ''' <param name="value">The value to convert.</param>
        ''' <returns>An <see cref="object"/> that represents the converted <paramref name="value"/>.</returns>
        Public Overrides Function ConvertFrom(ByVal context As ITypeDescriptorContext, ByVal culture As System.Globalization.CultureInfo, ByVal value As Object) As Object

            If (TypeOf value Is String) Then
                ' Strings are returned unchanged, so a name is neither checked against the
                ' condition list nor trimmed.
                Return value
            End If
            Return MyBase.ConvertFrom(context, culture, value)

        End Function

        ''' <summary>
        ''' Converts the given object to the specified type, using the specified context and culture information.
        ''' </summary>
        ''' <param name="context">An <see cref="ITypeDescriptorContext"/> that provides a format context.</param>
        ''' <param name="culture">The IFormatProvider to use as the current culture.</param>
        ''' <param name="value">The object to convert.</param>
        ''' <param name="destinationType">The <see cref="Type"/> to convert the <paramref name="value"/> parameter to.</param>
        ''' <returns>An Object that represents the converted <paramref name="value"/>.</returns>
        Public Overrides Function ConvertTo(ByVal context As ITypeDescriptorContext, ByVal culture As System.Globalization.CultureInfo, ByVal value As Object, ByVal destinationType As Type) As Object

            If destinationType Is GetType(String) Then
                ' Values go out as plain strings, the same form ConvertFrom accepts back.
                Return CStr(value)
            End If
            Return MyBase.ConvertTo(context, culture, value, destinationType)

        End Function

        ''' <summary>
        ''' Gets a value that indicates whether the list of standard values
        ''' returned from <see cref="GetStandardValues"/>
        ''' is an exclusive list.
        ''' </summary>
        ''' <param name="context">An <see cref="ITypeDescriptorContext"/> that provides a format context.</param>
        ''' <returns>
        ''' True if the <see cref="System.ComponentModel.TypeConverter.StandardValuesCollection"/> returned
        ''' from <see cref="GetStandardValues"/> is an exhaustive list of possible values; false if other values are possible.</returns>
        ''' <remarks>In this case, it will always be true.</remarks>
        Public Overrides Function GetStandardValuesExclusive(ByVal context As ITypeDescriptorContext) As Boolean

            ' The grid then offers only the listed names as a fixed dropdown. A stored name that
            ' has since left the scene is still accepted, because ConvertFrom passes any string
            ' through.
            Return True

        End Function

#End Region

    End Class

    ''' <summary>
    ''' Smart Vue sensor decoder block
    ''' </summary>
    <Serializable()>
    <SinglePlatformRequirement("IP")> _
    <SinglePlatformRequirement("Template:SmartVueModule")> _
    <ContextualHelp(ContextualHelpId.IPSmartSensorConditionSelector)>
    Public Class IPSmartVueConditionSelector
        Inherits CollapsibleBlock

#Region "Definitions"

        ''' <summary>
        ''' Gets the programmatic name of the shape.
        ''' </summary>
        ''' <value>
        ''' The programmatic name of the shape.
        ''' </value>
        Public Overrides ReadOnly Property ProgrammaticName As String
            Get
                Return "ComSensor Condition Selector"
            End Get
        End Property

        ''' <summary>
        ''' Gets the image of the shape.
        ''' </summary>
        ''' <returns>
        ''' The image of the shape.
        ''' </returns>
        Protected Overrides Function InternalGetImage() As Image
            Return GetBlockImage("SmartSensorInput")
        End Function

        ''' <summary>
        ''' Gets the category of the block
        ''' </summary>
        ''' <value>
        ''' The category of the block.
        ''' </value>
        Public Overrides ReadOnly Property Category As BlockCategory
            Get
                Return BlockCategory.SmartSensor
            End Get
        End Property

#Region "Properties"

        ''' <summary>
        ''' Gets the condition property.
        ''' </summary>
        <Browsable(False)>
        Public ReadOnly Property ConditionProperty As StringProperty
            Get
                Return Properties("Condition")
            End Get
        End Property

        ''' <summary>
        ''' Gets or sets the condition name
        ''' </summary>
        <Description("The name of the condition to select."), _
        DCCategory("General_CategoryAttribute_Design")> _
        <DefaultValue("")> _
        <TypeConverter(GetType(IPSmartVueConditionConverter))> _
        <CompilationTrigger()>
        Public Property Condition As String
            Get
                Return CStr(ConditionProperty.Value)
            End Get
            Set(ByVal value As String)
                ConditionProperty.Value = value
            End Set
        End Property

#End Region

#Region "Ports"

        ''' <summary>
        ''' Gets the output output port.
        ''' </summary>
        <Browsable(False)>
        Public ReadOnly Property OutOutput() As OutputPort
            Get
                Return OutputPorts("Output")
            End Get
        End Property

#End Region

#End Region

#Region "Ctor"

        ''' <summary>
        ''' Create a new instance of the class.
        ''' </summary>
        Public Sub New()
            MyBase.New()

            Width = 180
            CreatePorts()

        End Sub

        ''' <summary>
        ''' Create a new instance of the class.
        ''' </summary>
        ''' <param name="info">serialization info</param>
        ''' <param name="context">steaming context</param>
        Protected Sub New(ByVal info As SerializationInfo, ByVal context As StreamingContext)
            MyBase.New(info, context)

            ' Ports are created in both constructors, so a deserialized selector has the same
            ' Output port as a new one.
            CreatePorts()

        End Sub

#End Region

#Region "Private Methods"

        ''' <summary>
        ''' Creates the properties.
        ''' </summary>
        Protected Overrides Sub CreateProperties()

            ' The key must stay "Condition", because ConditionProperty looks the property up by
            ' this name.
            Properties.Add(New StringProperty("Condition", String.Empty))

        End Sub

        ''' <summary>
        ''' Creates the ports.
        ''' </summary>
        Private Sub CreatePorts()

            OutputPorts.Add(New OutputPort(Me, "Output", PortType.General, False))

        End Sub

        ''' <summary>
        ''' Clones this shape.
        ''' </summary>
        ''' <returns>
        ''' The cloned shape.
        ''' </returns>
        Public Overrides Function Clone() As Shape

            Dim block As New IPSmartVueConditionSelector()
            ' The clone is built with the parameterless constructor, so it has its own Output port
            ' before CopyShapeProperties runs.
            CopyShapeProperties(block)
            Return block

        End Function

        ''' <summary>
        ''' Gives derived classes the opportunity to 
        ''' add various post processing to a property change.
        ''' </summary>
        ''' <param name="prop">property being changed</param>
        ''' <param name="oldValue">old value</param>
        ''' <param name="newValue">new value</param>
        Protected Overrides Sub OnPropertyChanged(ByVal prop As ShapeProperty, ByVal oldValue As Object, ByVal newValue As Object)
            MyBase.OnPropertyChanged(prop, oldValue, newValue)

            ' As on the condition block, only a non-empty condition renames the block, and the
            ' base handler runs first.
            If prop Is ConditionProperty AndAlso Not String.IsNullOrEmpty(Condition) Then
                Name = Condition
            End If

        End Sub

#End Region

    End Class

End Namespace
