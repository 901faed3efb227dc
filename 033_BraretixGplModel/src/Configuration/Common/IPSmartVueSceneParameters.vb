' Models one display scene as a component whose settings are kept in a keyed property collection
' on the base class instead of in fields. The constructor fills that collection once, by name and
' generic type. Each public getter then fetches its entry with the same literal string and returns
' the property object itself, carrying the attribute marking used when it is written out. A
' private set of members implements the scene interface by reading and writing Value on those same
' objects, so interface callers see plain values while one store backs both views. The getters
' rely on the registrations made in New, and all of those run before New returns.
Imports Braretix.Shared.Properties

Namespace Configuration.Common
    ''' <summary>
    ''' One scene of a room display unit, written as a Scene element. Each setting is a named
    ''' property object registered in the constructor, and each is written as an XML attribute.
    ''' </summary>
    <XmlElementName("Scene")>
    Public Class IPSmartVueSceneParameters
        Inherits Component
        Implements ISmartVueSceneParameters


        ''' <summary>
        ''' Overridden only to attach the attribute representation. The value still comes from the
        ''' base component.
        ''' </summary>
        <XmlRepresentation(XmlRepresentation.Attribute)>
        Public Overrides ReadOnly Property Name As GenericProperty(Of String)
            Get
                ' No Name entry is registered in this class's constructor. The name passed to New
                ' reaches the base through MyBase.New, and this getter returns whatever the base
                ' holds for it.
                Return MyBase.Name
            End Get
        End Property

        ''' <summary>
        ''' Index is the only setting given a value at construction, taken from the index argument.
        ''' </summary>
        <XmlRepresentation(XmlRepresentation.Attribute)>
        Public ReadOnly Property Index As GenericProperty(Of Integer)
            Get
                ' Each key passed to Properties must match a name registered with AddProperty in
                ' the constructor. The generic type registered there must match this property's
                ' declared return type.
                Return Properties("Index")
            End Get
        End Property

        ''' <summary>
        ''' Created without an initial value, so the scene function starts at whatever
        ''' GenericProperty gives when no value is supplied. It keeps that value until it is set
        ''' through this object or through the interface member further down.
        ''' </summary>
        <XmlRepresentation(XmlRepresentation.Attribute)>
        Public ReadOnly Property SceneFunction As GenericProperty(Of SmartVueSceneFunction)
            Get
                ' The key is a literal string and is not tied to the property name. Renaming the
                ' property without also changing this string and the one in New leaves the getter
                ' looking up the old key.
                Return Properties("SceneFunction")
            End Get
        End Property

        ''' <summary>
        ''' Any Integer is stored as is. Nothing in this class limits the range or reads the number.
        ''' </summary>
        <XmlRepresentation(XmlRepresentation.Attribute)>
        Public ReadOnly Property FunctionParameters As GenericProperty(Of Integer)
            Get
                Return Properties("FunctionParameters")
            End Get
        End Property
        ''' <summary>
        ''' Precision is a plain Integer with no check. Zero, negative and very large values are all
        ''' kept and written out unchanged.
        ''' </summary>
        <XmlRepresentation(XmlRepresentation.Attribute)>
        Public ReadOnly Property Precision As GenericProperty(Of Integer)
            Get
                Return Properties("Precision")
            End Get
        End Property


        ''' <summary>
        ''' BlinkValue and BlinkString are separate Boolean entries. Setting one never changes the
        ''' other.
        ''' </summary>
        <XmlRepresentation(XmlRepresentation.Attribute)>
        Public ReadOnly Property BlinkValue As GenericProperty(Of Boolean)
            Get
                Return Properties("BlinkValue")
            End Get
        End Property

        ''' <summary>
        ''' Registered as Boolean in New. A GenericProperty of another type stored under this key
        ''' would not match the declared return type here.
        ''' </summary>
        <XmlRepresentation(XmlRepresentation.Attribute)>
        Public ReadOnly Property BlinkString As GenericProperty(Of Boolean)
            Get
                Return Properties("BlinkString")
            End Get
        End Property

        ''' <summary>
        ''' ConditionIndex and ReverseCondition are stored independently. Nothing here checks that a
        ''' condition index is set before ReverseCondition is turned on.
        ''' </summary>
        <XmlRepresentation(XmlRepresentation.Attribute)>
        Public ReadOnly Property ConditionIndex As GenericProperty(Of Integer)
            Get
                Return Properties("ConditionIndex")
            End Get
        End Property

        ''' <summary>
        ''' A Boolean with no initial value in New, so it starts at the unset default until
        ''' assigned.
        ''' </summary>
        <XmlRepresentation(XmlRepresentation.Attribute)>
        Public ReadOnly Property ReverseCondition As GenericProperty(Of Boolean)
            Get
                Return Properties("ReverseCondition")
            End Get
        End Property

        ''' <summary>
        ''' The event index is an Integer that is not compared with any other property or scene.
        ''' </summary>
        <XmlRepresentation(XmlRepresentation.Attribute)>
        Public ReadOnly Property EventIndex As GenericProperty(Of Integer)
            Get
                Return Properties("EventIndex")
            End Get
        End Property

        ''' <summary>
        ''' The timeout is kept as a bare Integer with no unit or range applied here. Zero or a
        ''' negative number is stored just like any other value.
        ''' </summary>
        <XmlRepresentation(XmlRepresentation.Attribute)>
        Public ReadOnly Property TimeOut As GenericProperty(Of Integer)
            Get
                Return Properties("TimeOut")
            End Get
        End Property

        ''' <summary>
        ''' This and the other scene-index properties that follow are plain Integers. Nothing here
        ''' compares them with the Index of any existing scene, so a number that matches no scene is
        ''' accepted.
        ''' </summary>
        <XmlRepresentation(XmlRepresentation.Attribute)>
        Public ReadOnly Property TimeOutSceneIndex As GenericProperty(Of Integer)
            Get
                Return Properties("TimeOutSceneIndex")
            End Get
        End Property

        ''' <summary>
        ''' Like the other index links, it starts unset because New passes no value for it.
        ''' </summary>
        <XmlRepresentation(XmlRepresentation.Attribute)>
        Public ReadOnly Property NextSceneIndex As GenericProperty(Of Integer)
            Get
                Return Properties("NextSceneIndex")
            End Get
        End Property

        ''' <summary>
        ''' MenuButtonSceneIndex and MenuButtonHoldSceneIndex are two distinct entries. Giving both
        ''' the same number is allowed and not detected.
        ''' </summary>
        <XmlRepresentation(XmlRepresentation.Attribute)>
        Public ReadOnly Property MenuButtonSceneIndex As GenericProperty(Of Integer)
            Get
                Return Properties("MenuButtonSceneIndex")
            End Get
        End Property

        <XmlRepresentation(XmlRepresentation.Attribute)>
        Public ReadOnly Property MenuButtonHoldSceneIndex As GenericProperty(Of Integer)
            Get
                Return Properties("MenuButtonHoldSceneIndex")
            End Get
        End Property

        ''' <summary>
        ''' UpButtonSceneIndex and DownButtonSceneIndex each have their own entry registered in New,
        ''' in the same order they appear here.
        ''' </summary>
        <XmlRepresentation(XmlRepresentation.Attribute)>
        Public ReadOnly Property UpButtonSceneIndex As GenericProperty(Of Integer)
            Get
                Return Properties("UpButtonSceneIndex")
            End Get
        End Property

        <XmlRepresentation(XmlRepresentation.Attribute)>
        Public ReadOnly Property DownButtonSceneIndex As GenericProperty(Of Integer)
            Get
                Return Properties("DownButtonSceneIndex")
            End Get
        End Property
        ''' <summary>
        ''' The twelve selection settings all share the SmartVueRegisterSelection type and are
        ''' registered in the constructor in the same order as declared here.
        ''' </summary>
        <XmlRepresentation(XmlRepresentation.Attribute)>
        Public ReadOnly Property StringSelection As GenericProperty(Of SmartVueRegisterSelection)
            Get
                ' All twelve selection keys share one generic type. Mixing up two key strings here
                ' would still convert without error and would quietly return the wrong setting.
                Return Properties("StringSelection")
            End Get
        End Property
        <XmlRepresentation(XmlRepresentation.Attribute)>
        Public ReadOnly Property ValueSelection As GenericProperty(Of SmartVueRegisterSelection)
            Get
                Return Properties("ValueSelection")
            End Get
        End Property
        <XmlRepresentation(XmlRepresentation.Attribute)>
        Public ReadOnly Property UnitSelection As GenericProperty(Of SmartVueRegisterSelection)
            Get
                ' Returns the property object, not its value. Callers that want the plain value go
                ' through Value or through the interface member.
                Return Properties("UnitSelection")
            End Get
        End Property
        <XmlRepresentation(XmlRepresentation.Attribute)>
        Public ReadOnly Property FanSpeedSelection As GenericProperty(Of SmartVueRegisterSelection)
            Get
                Return Properties("FanSpeedSelection")
            End Get
        End Property
        <XmlRepresentation(XmlRepresentation.Attribute)>
        Public ReadOnly Property HvacSelection As GenericProperty(Of SmartVueRegisterSelection)
            Get
                ' As with every selection entry, no value is given at registration, so it starts
                ' unset.
                Return Properties("HvacSelection")
            End Get
        End Property
        <XmlRepresentation(XmlRepresentation.Attribute)>
        Public ReadOnly Property OccupancySelection As GenericProperty(Of SmartVueRegisterSelection)
            Get
                Return Properties("OccupancySelection")
            End Get
        End Property
        <XmlRepresentation(XmlRepresentation.Attribute)>
        Public ReadOnly Property GreenSelection As GenericProperty(Of SmartVueRegisterSelection)
            Get
                ' Each selection entry is separate, so assigning one register selection never
                ' changes another.
                Return Properties("GreenSelection")
            End Get
        End Property
        <XmlRepresentation(XmlRepresentation.Attribute)>
        Public ReadOnly Property AlarmSelection As GenericProperty(Of SmartVueRegisterSelection)
            Get
                Return Properties("AlarmSelection")
            End Get
        End Property
        <XmlRepresentation(XmlRepresentation.Attribute)>
        Public ReadOnly Property LightSelection As GenericProperty(Of SmartVueRegisterSelection)
            Get
                ' The key string must match the one registered in New exactly, including letter
                ' case as the lookup compares it.
                Return Properties("LightSelection")
            End Get
        End Property
        <XmlRepresentation(XmlRepresentation.Attribute)>
        Public ReadOnly Property BlindSelection As GenericProperty(Of SmartVueRegisterSelection)
            Get
                Return Properties("BlindSelection")
            End Get
        End Property
        <XmlRepresentation(XmlRepresentation.Attribute)>
        Public ReadOnly Property TemperatureSelection As GenericProperty(Of SmartVueRegisterSelection)
            Get
                ' Its value is reached the same way as every other selection, through Value on the
                ' returned object.
                Return Properties("TemperatureSelection")
            End Get
        End Property
        <XmlRepresentation(XmlRepresentation.Attribute)>
        Public ReadOnly Property ClockSelection As GenericProperty(Of SmartVueRegisterSelection)
            Get
                ' Last of the selection getters. Its registration is also the final AddProperty
                ' call in New.
                Return Properties("ClockSelection")
            End Get
        End Property

        ''' <summary>
        ''' Registers every setting the getters above look up. Adding a getter without a matching
        ''' AddProperty, or registering a name with a different generic type, breaks the pairing
        ''' between getter and stored property. Only Index receives an initial value here. The other
        ''' properties are created without one.
        ''' </summary>
        Public Sub New(name As String, index As Integer)
            ' The base constructor call has to come first in a VB constructor. It sets up the base
            ' component with the name before any AddProperty registers entries on it.
            MyBase.New(name)

            ' The constructor argument index is stored as the Index property, so the scene
            ' position is fixed by whoever creates the scene.
            AddProperty(New GenericProperty(Of Integer)(Me, "Index", index))
            ' Registered without a third argument, unlike Index. For example, New
            ' IPSmartVueSceneParameters(n, 3) builds Index with 3, and this entry and all later
            ' ones are built with no value.
            AddProperty(New GenericProperty(Of SmartVueSceneFunction)(Me, "SceneFunction"))
            AddProperty(New GenericProperty(Of Integer)(Me, "FunctionParameters"))
            AddProperty(New GenericProperty(Of Integer)(Me, "Precision"))

            ' Each entry is constructed with Me as its first argument, so every property object is
            ' created with a reference to this scene.
            AddProperty(New GenericProperty(Of Boolean)(Me, "BlinkValue"))
            AddProperty(New GenericProperty(Of Boolean)(Me, "BlinkString"))
            AddProperty(New GenericProperty(Of Integer)(Me, "ConditionIndex"))
            AddProperty(New GenericProperty(Of Boolean)(Me, "ReverseCondition"))
            AddProperty(New GenericProperty(Of Integer)(Me, "EventIndex"))
            AddProperty(New GenericProperty(Of Integer)(Me, "TimeOut"))

            ' The six scene-link Integers are registered together here. Each one has a getter
            ' above and an interface member below that use the same key.
            AddProperty(New GenericProperty(Of Integer)(Me, "TimeOutSceneIndex"))
            AddProperty(New GenericProperty(Of Integer)(Me, "NextSceneIndex"))
            AddProperty(New GenericProperty(Of Integer)(Me, "MenuButtonSceneIndex"))
            AddProperty(New GenericProperty(Of Integer)(Me, "MenuButtonHoldSceneIndex"))
            AddProperty(New GenericProperty(Of Integer)(Me, "UpButtonSceneIndex"))
            AddProperty(New GenericProperty(Of Integer)(Me, "DownButtonSceneIndex"))
            ' From here on, the twelve register selections are registered. Adding a thirteenth
            ' means adding an AddProperty line here, a getter above with the same key and type,
            ' and an interface member below if the interface declares one.
            AddProperty(New GenericProperty(Of SmartVueRegisterSelection)(Me, "StringSelection"))
            AddProperty(New GenericProperty(Of SmartVueRegisterSelection)(Me, "ValueSelection"))
            AddProperty(New GenericProperty(Of SmartVueRegisterSelection)(Me, "UnitSelection"))
            AddProperty(New GenericProperty(Of SmartVueRegisterSelection)(Me, "FanSpeedSelection"))
            AddProperty(New GenericProperty(Of SmartVueRegisterSelection)(Me, "HvacSelection"))
            AddProperty(New GenericProperty(Of SmartVueRegisterSelection)(Me, "OccupancySelection"))
            AddProperty(New GenericProperty(Of SmartVueRegisterSelection)(Me, "GreenSelection"))
            AddProperty(New GenericProperty(Of SmartVueRegisterSelection)(Me, "AlarmSelection"))
            AddProperty(New GenericProperty(Of SmartVueRegisterSelection)(Me, "LightSelection"))
            AddProperty(New GenericProperty(Of SmartVueRegisterSelection)(Me, "BlindSelection"))
            AddProperty(New GenericProperty(Of SmartVueRegisterSelection)(Me, "TemperatureSelection"))
            ' Every key used by a getter in this class is registered before New returns, so a
            ' getter is never called before its entry exists.
            AddProperty(New GenericProperty(Of SmartVueRegisterSelection)(Me, "ClockSelection"))

        End Sub

        ''' <summary>
        ''' The interface members are implemented privately under different names. The public
        ''' properties with the same names return property objects, while the interface works with
        ''' plain values.
        ''' </summary>
        Private Property SceneFunction_Implementation As SmartVueSceneFunction Implements ISmartVueSceneParameters.SceneFunction
            Get
                ' Goes through the property object's Value. Changes made through the interface and
                ' through the public property therefore land in the same stored value that is
                ' written to XML.
                Return Me.SceneFunction.Value
            End Get
            Set(value As SmartVueSceneFunction)
                ' Assigns straight to the shared property object with no check or conversion. A
                ' value set through the interface is read back by the public SceneFunction getter
                ' and is the value written out.
                Me.SceneFunction.Value = value
            End Set
        End Property
        ''' <summary>
        ''' Me.FunctionParameters here means the public property that returns the object, not this
        ''' member. The different implementing name is what keeps the two from clashing in one
        ''' class.
        ''' </summary>
        Private Property FunctionParameters_Implementation As Integer Implements ISmartVueSceneParameters.FunctionParameters
            Get
                Return Me.FunctionParameters.Value
            End Get
            Set(value As Integer)
                Me.FunctionParameters.Value = value
            End Set
        End Property
        ''' <summary>
        ''' Precision passes through with no range check, so any Integer set here lands directly in
        ''' the stored property.
        ''' </summary>
        Private Property Precision_Implementation As Integer Implements ISmartVueSceneParameters.Precision
            Get
                Return Me.Precision.Value
            End Get
            Set(value As Integer)
                Me.Precision.Value = value
            End Set
        End Property
        ''' <summary>
        ''' Reading through the interface returns the current Value of the BlinkValue object, so it
        ''' reflects changes made through either path.
        ''' </summary>
        Private Property BlinkValue_Implementation As Boolean Implements ISmartVueSceneParameters.BlinkValue
            Get
                Return Me.BlinkValue.Value
            End Get
            Set(value As Boolean)
                Me.BlinkValue.Value = value
            End Set
        End Property
        Private Property BlinkString_Implementation As Boolean Implements ISmartVueSceneParameters.BlinkString
            Get
                Return Me.BlinkString.Value
            End Get
            Set(value As Boolean)
                Me.BlinkString.Value = value
            End Set
        End Property
        ''' <summary>
        ''' The getter returns the Integer from Value. It gives the unset default if nothing was
        ''' assigned after construction.
        ''' </summary>
        Private Property ConditionIndex_Implementation As Integer Implements ISmartVueSceneParameters.ConditionIndex
            Get
                Return Me.ConditionIndex.Value
            End Get
            Set(value As Integer)
                Me.ConditionIndex.Value = value
            End Set
        End Property
        Private Property ReverseCondition_Implementation As Boolean Implements ISmartVueSceneParameters.ReverseCondition
            Get
                Return Me.ReverseCondition.Value
            End Get
            Set(value As Boolean)
                Me.ReverseCondition.Value = value
            End Set
        End Property
        Private Property EventIndex_Implementation As Integer Implements ISmartVueSceneParameters.EventIndex
            Get
                Return Me.EventIndex.Value
            End Get
            Set(value As Integer)
                Me.EventIndex.Value = value
            End Set
        End Property
        ''' <summary>
        ''' TimeOut is forwarded unchanged. A zero or negative number set through the interface is
        ''' stored and later written out as it is.
        ''' </summary>
        Private Property TimeOut_Implementation As Integer Implements ISmartVueSceneParameters.TimeOut
            Get
                Return Me.TimeOut.Value
            End Get
            Set(value As Integer)
                Me.TimeOut.Value = value
            End Set
        End Property
        Private Property TimeOutSceneIndex_Implementation As Integer Implements ISmartVueSceneParameters.TimeOutSceneIndex
            Get
                Return Me.TimeOutSceneIndex.Value
            End Get
            Set(value As Integer)
                Me.TimeOutSceneIndex.Value = value
            End Set
        End Property
        ''' <summary>
        ''' Scene links set through the interface are not checked against other scenes, so a value
        ''' pointing at a scene that does not exist is kept.
        ''' </summary>
        Private Property NextSceneIndex_Implementation As Integer Implements ISmartVueSceneParameters.NextSceneIndex
            Get
                Return Me.NextSceneIndex.Value
            End Get
            Set(value As Integer)
                Me.NextSceneIndex.Value = value
            End Set
        End Property
        Private Property MenuButtonSceneIndex_Implementation As Integer Implements ISmartVueSceneParameters.MenuButtonSceneIndex
            Get
                Return Me.MenuButtonSceneIndex.Value
            End Get
            Set(value As Integer)
                Me.MenuButtonSceneIndex.Value = value
            End Set
        End Property
        ''' <summary>
        ''' The hold and press links for the menu button are forwarded to two different property
        ''' objects, so setting one leaves the other unchanged.
        ''' </summary>
        Private Property MenuButtonHoldSceneIndex_Implementation As Integer Implements ISmartVueSceneParameters.MenuButtonHoldSceneIndex
            Get
                Return Me.MenuButtonHoldSceneIndex.Value
            End Get
            Set(value As Integer)
                Me.MenuButtonHoldSceneIndex.Value = value
            End Set
        End Property
        Private Property UpButtonSceneIndex_Implementation As Integer Implements ISmartVueSceneParameters.UpButtonSceneIndex
            Get
                Return Me.UpButtonSceneIndex.Value
            End Get
            Set(value As Integer)
                Me.UpButtonSceneIndex.Value = value
            End Set
        End Property
        ''' <summary>
        ''' Last of the Integer members. The register selections below use the same pattern with a
        ''' different value type.
        ''' </summary>
        Private Property DownButtonSceneIndex_Implementation As Integer Implements ISmartVueSceneParameters.DownButtonSceneIndex
            Get
                Return Me.DownButtonSceneIndex.Value
            End Get
            Set(value As Integer)
                Me.DownButtonSceneIndex.Value = value
            End Set
        End Property
        ''' <summary>
        ''' The register-selection members below follow the same pattern. Each getter and setter
        ''' forwards to Value of the matching property object with no conversion.
        ''' </summary>
        Private Property StringSelection_Implementation As SmartVueRegisterSelection Implements ISmartVueSceneParameters.StringSelection
            Get
                ' Reads Value from the object returned by the public StringSelection getter. That
                ' object is the one registered under the same key in New.
                Return Me.StringSelection.Value
            End Get
            Set(value As SmartVueRegisterSelection)
                Me.StringSelection.Value = value
            End Set
        End Property
        Private Property ValueSelection_Implementation As SmartVueRegisterSelection Implements ISmartVueSceneParameters.ValueSelection
            Get
                Return Me.ValueSelection.Value
            End Get
            Set(value As SmartVueRegisterSelection)
                Me.ValueSelection.Value = value
            End Set
        End Property

        Private Property UnitSelection_Implementation As SmartVueRegisterSelection Implements ISmartVueSceneParameters.UnitSelection
            Get
                Return Me.UnitSelection.Value
            End Get
            Set(value As SmartVueRegisterSelection)
                Me.UnitSelection.Value = value
            End Set
        End Property

        Private Property FanSpeedSelection_Implementation As SmartVueRegisterSelection Implements ISmartVueSceneParameters.FanSpeedSelection
            Get
                Return Me.FanSpeedSelection.Value
            End Get
            Set(value As SmartVueRegisterSelection)
                Me.FanSpeedSelection.Value = value
            End Set
        End Property

        ''' <summary>
        ''' Forwards to the HvacSelection object only, so the other selection entries keep their own
        ''' values.
        ''' </summary>
        Private Property HvacSelection_Implementation As SmartVueRegisterSelection Implements ISmartVueSceneParameters.HvacSelection
            Get
                Return Me.HvacSelection.Value
            End Get
            Set(value As SmartVueRegisterSelection)
                Me.HvacSelection.Value = value
            End Set
        End Property

        Private Property OccupancySelection_Implementation As SmartVueRegisterSelection Implements ISmartVueSceneParameters.OccupancySelection
            Get
                Return Me.OccupancySelection.Value
            End Get
            Set(value As SmartVueRegisterSelection)
                Me.OccupancySelection.Value = value
            End Set
        End Property

        Private Property GreenSelection_Implementation As SmartVueRegisterSelection Implements ISmartVueSceneParameters.GreenSelection
            Get
                Return Me.GreenSelection.Value
            End Get
            Set(value As SmartVueRegisterSelection)
                Me.GreenSelection.Value = value
            End Set
        End Property

        Private Property AlarmSelection_Implementation As SmartVueRegisterSelection Implements ISmartVueSceneParameters.AlarmSelection
            Get
                Return Me.AlarmSelection.Value
            End Get
            Set(value As SmartVueRegisterSelection)
                Me.AlarmSelection.Value = value
            End Set
        End Property

        ''' <summary>
        ''' Same direct pass-through of Value. Nothing is cached here, so each read goes back to the
        ''' property object.
        ''' </summary>
        Private Property LightSelection_Implementation As SmartVueRegisterSelection Implements ISmartVueSceneParameters.LightSelection
            Get
                Return Me.LightSelection.Value
            End Get
            Set(value As SmartVueRegisterSelection)
                Me.LightSelection.Value = value
            End Set
        End Property

        Private Property BlindSelection_Implementation As SmartVueRegisterSelection Implements ISmartVueSceneParameters.BlindSelection
            Get
                Return Me.BlindSelection.Value
            End Get
            Set(value As SmartVueRegisterSelection)
                Me.BlindSelection.Value = value
            End Set
        End Property

        Private Property TemperatureSelection_Implementation As SmartVueRegisterSelection Implements ISmartVueSceneParameters.TemperatureSelection
            Get
                Return Me.TemperatureSelection.Value
            End Get
            Set(value As SmartVueRegisterSelection)
                Me.TemperatureSelection.Value = value
            End Set
        End Property

        ''' <summary>
        ''' Last interface member, paired with the final registration in New. Every interface
        ''' setting therefore has both a getter key and a registered entry behind it.
        ''' </summary>
        Private Property ClockSelection_Implementation As SmartVueRegisterSelection Implements ISmartVueSceneParameters.ClockSelection
            Get
                Return Me.ClockSelection.Value
            End Get
            Set(value As SmartVueRegisterSelection)
                Me.ClockSelection.Value = value
            End Set
        End Property

    End Class

End Namespace
