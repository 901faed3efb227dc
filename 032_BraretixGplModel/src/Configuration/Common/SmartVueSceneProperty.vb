' Holds a scene's settings as twenty-four one-byte child elements of a structure property and
' converts them to and from the typed values of ISmartVueSceneParameters. The constructor creates
' every element once, and each public property fetches its element again by the same name. The
' private interface members read or write those elements' values or single bit fields. Scalars
' pass through unchanged, flags become Booleans by a zero or non-zero test, and selections split
' into a value and a register flag. TimeOut is the only member that does arithmetic: it converts
' between seconds and a stored count plus a scale bit.
Imports Braretix.Network.Data.Bacnet
Imports Braretix.Shared.Properties
Imports Braretix.Shared.Xml

Namespace Configuration.Common

#Region "Smart Vue Scene Property"

    ''' <summary>
    ''' Scene settings as a structure of one-byte fields. Every bit-field width list below adds up
    ''' to 8, so each occupies a byte like the 8-bit scalars. The interface members map those bits
    ''' to typed values.
    ''' </summary>
    Public Class SmartVueSceneProperty

        Inherits StructureProperty
        Implements ISmartVueSceneParameters

#Region "Public Properties"

        ''' <summary>
        ''' Each getter looks up its element by the name string the constructor used when creating
        ''' it. Renaming an element therefore means changing the string in both places, or the
        ''' lookup no longer finds the element created below.
        ''' </summary>
        Public ReadOnly Property SceneFunction As ScalarProperty
            Get
                Return GetElement("SceneFunction")
            End Get
        End Property

        Public ReadOnly Property FunctionParameters As ScalarProperty
            Get
                Return GetElement("FunctionParameters")
            End Get
        End Property

        ''' <summary>
        ''' Options and the other bit-field getters return the element itself. Its Bits collection
        ''' has one entry per width in the list passed in the constructor, so Bits(0) is the first
        ''' width.
        ''' </summary>
        Public ReadOnly Property Options As ExtendedBitFieldProperty
            Get
                Return GetElement("Options")
            End Get
        End Property

        Public ReadOnly Property Condition As ExtendedBitFieldProperty
            Get
                Return GetElement("Condition")
            End Get
        End Property

        ''' <summary>
        ''' Event is a reserved word in Visual Basic, so the declaration needs brackets. The
        ''' interface member EventIndex uses only this element's first field.
        ''' </summary>
        Public ReadOnly Property [Event] As ExtendedBitFieldProperty
            Get
                Return GetElement("Event")
            End Get
        End Property

        ''' <summary>
        ''' Returns the encoded form, so code using this element directly sees a count and a scale
        ''' bit, including the 127 marker. The interface TimeOut property below is where seconds are
        ''' worked out.
        ''' </summary>
        Public ReadOnly Property TimeOut As ExtendedBitFieldProperty
            Get
                Return GetElement("TimeOut")
            End Get
        End Property

        ''' <summary>
        ''' TimeOutScene and the five scalars after it each hold a scene number as a raw byte. The
        ''' matching interface members ending in SceneIndex pass it through unconverted.
        ''' </summary>
        Public ReadOnly Property TimeOutScene As ScalarProperty
            Get
                Return GetElement("TimeOutScene")
            End Get
        End Property

        Public ReadOnly Property NextScene As ScalarProperty
            Get
                Return GetElement("NextScene")
            End Get
        End Property

        Public ReadOnly Property MenuButtonScene As ScalarProperty
            Get
                Return GetElement("MenuButtonScene")
            End Get
        End Property

        Public ReadOnly Property MenuButtonHoldScene As ScalarProperty
            Get
                Return GetElement("MenuButtonHoldScene")
            End Get
        End Property

        Public ReadOnly Property UpButtonScene As ScalarProperty
            Get
                Return GetElement("UpButtonScene")
            End Get
        End Property

        Public ReadOnly Property DownButtonScene As ScalarProperty
            Get
                Return GetElement("DownButtonScene")
            End Get
        End Property

        ''' <summary>
        ''' StringSelection through ClockSelection share one two-field layout. Each is exposed in
        ''' typed form by the interface member of the same name.
        ''' </summary>
        Public ReadOnly Property StringSelection As ExtendedBitFieldProperty
            Get
                Return GetElement("StringSelection")
            End Get
        End Property

        Public ReadOnly Property ValueSelection As ExtendedBitFieldProperty
            Get
                Return GetElement("ValueSelection")
            End Get
        End Property

        Public ReadOnly Property UnitSelection As ExtendedBitFieldProperty
            Get
                Return GetElement("UnitSelection")
            End Get
        End Property

        Public ReadOnly Property FanSpeedSelection As ExtendedBitFieldProperty
            Get
                Return GetElement("FanSpeedSelection")
            End Get
        End Property

        Public ReadOnly Property HvacSelection As ExtendedBitFieldProperty
            Get
                Return GetElement("HvacSelection")
            End Get
        End Property

        Public ReadOnly Property OccupancySelection As ExtendedBitFieldProperty
            Get
                Return GetElement("OccupancySelection")
            End Get
        End Property

        Public ReadOnly Property GreenSelection As ExtendedBitFieldProperty
            Get
                Return GetElement("GreenSelection")
            End Get
        End Property

        Public ReadOnly Property AlarmSelection As ExtendedBitFieldProperty
            Get
                Return GetElement("AlarmSelection")
            End Get
        End Property

        Public ReadOnly Property LightSelection As ExtendedBitFieldProperty
            Get
                Return GetElement("LightSelection")
            End Get
        End Property

        Public ReadOnly Property BlindSelection As ExtendedBitFieldProperty
            Get
                Return GetElement("BlindSelection")
            End Get
        End Property

        Public ReadOnly Property TemperatureSelection As ExtendedBitFieldProperty
            Get
                Return GetElement("TemperatureSelection")
            End Get
        End Property

        Public ReadOnly Property ClockSelection As ExtendedBitFieldProperty
            Get
                Return GetElement("ClockSelection")
            End Get
        End Property

#End Region

#Region "Constructors"

        ''' <summary>
        ''' Owner and name go to the base structure first. The elements are then added by name, and
        ''' every public getter above depends on its name being among them.
        ''' </summary>
        Public Sub New(ByVal owner As Object, ByVal name As String)

            MyBase.New(owner, name)

            ' The scene function byte is cast to SmartVueSceneFunction by the interface. The
            ' parameter byte beside it is handed out as a plain Integer.
            AddNewElement(New ScalarProperty(Me, "SceneFunction", ScalarPropertyType.UnsignedInteger8Bits))
            AddNewElement(New ScalarProperty(Me, "FunctionParameters", ScalarPropertyType.UnsignedInteger8Bits))
            ' Widths 3,1,1,3: Bits(0) is precision (0..7), Bits(1) is blink value, Bits(2) is
            ' blink string. The last 3 bits are not mapped by the interface.
            AddNewElement(New ExtendedBitFieldProperty(Me, "Options", New Integer() {3, 1, 1, 3}))
            ' Widths 4,1,3: Bits(0) is the condition index (0..15), Bits(1) is the reverse flag.
            ' The last 3 bits are not mapped.
            AddNewElement(New ExtendedBitFieldProperty(Me, "Condition", New Integer() {4, 1, 3}))
            ' Widths 7,1: Bits(0) is the event index (0..127). Bits(1) is not mapped by the
            ' interface.
            AddNewElement(New ExtendedBitFieldProperty(Me, "Event", New Integer() {7, 1}))
            ' Widths 7,1: Bits(0) is the count and Bits(1) selects the scale, where 1 means
            ' minutes and 0 means seconds. A count of 127 means no timeout.
            AddNewElement(New ExtendedBitFieldProperty(Me, "TimeOut", New Integer() {7, 1}))
            ' These six scalars are the scene numbers reached by the timeout, by the next step and
            ' by the menu, hold, up and down buttons, going by their element names.
            AddNewElement(New ScalarProperty(Me, "TimeOutScene", ScalarPropertyType.UnsignedInteger8Bits))
            AddNewElement(New ScalarProperty(Me, "NextScene", ScalarPropertyType.UnsignedInteger8Bits))
            AddNewElement(New ScalarProperty(Me, "MenuButtonScene", ScalarPropertyType.UnsignedInteger8Bits))
            AddNewElement(New ScalarProperty(Me, "MenuButtonHoldScene", ScalarPropertyType.UnsignedInteger8Bits))
            AddNewElement(New ScalarProperty(Me, "UpButtonScene", ScalarPropertyType.UnsignedInteger8Bits))
            AddNewElement(New ScalarProperty(Me, "DownButtonScene", ScalarPropertyType.UnsignedInteger8Bits))
            ' Each selection uses widths 7,1: a 7-bit value (0..127) plus a flag telling whether
            ' the value names a register.
            AddNewElement(New ExtendedBitFieldProperty(Me, "StringSelection", New Integer() {7, 1}))
            AddNewElement(New ExtendedBitFieldProperty(Me, "ValueSelection", New Integer() {7, 1}))
            AddNewElement(New ExtendedBitFieldProperty(Me, "UnitSelection", New Integer() {7, 1}))
            AddNewElement(New ExtendedBitFieldProperty(Me, "FanSpeedSelection", New Integer() {7, 1}))
            AddNewElement(New ExtendedBitFieldProperty(Me, "HvacSelection", New Integer() {7, 1}))
            AddNewElement(New ExtendedBitFieldProperty(Me, "OccupancySelection", New Integer() {7, 1}))
            AddNewElement(New ExtendedBitFieldProperty(Me, "GreenSelection", New Integer() {7, 1}))
            AddNewElement(New ExtendedBitFieldProperty(Me, "AlarmSelection", New Integer() {7, 1}))
            AddNewElement(New ExtendedBitFieldProperty(Me, "LightSelection", New Integer() {7, 1}))
            AddNewElement(New ExtendedBitFieldProperty(Me, "BlindSelection", New Integer() {7, 1}))
            AddNewElement(New ExtendedBitFieldProperty(Me, "TemperatureSelection", New Integer() {7, 1}))
            ' Two 8-bit scalars, four bit fields, six more scalars and twelve selections:
            ' twenty-four elements in all, each one byte wide.
            AddNewElement(New ExtendedBitFieldProperty(Me, "ClockSelection", New Integer() {7, 1}))
        End Sub

#End Region

#Region "ISmartVueSceneParameters"

        ''' <summary>
        ''' Casts the raw byte to the enumeration without checking that the value is defined.
        ''' </summary>
        Private Property ISmartVueSceneParameters_SceneFunction As SmartVueSceneFunction Implements ISmartVueSceneParameters.SceneFunction
            Get
                Return CType(SceneFunction.Value, SmartVueSceneFunction)
            End Get
            Set(value As SmartVueSceneFunction)
                ' CInt turns the enumeration member into its underlying number before it is stored
                ' in the 8-bit element.
                SceneFunction.Value = CInt(value)
            End Set
        End Property

        ''' <summary>
        ''' No conversion or range check happens here in either direction. The Integer goes straight
        ''' to the scalar element and comes straight back.
        ''' </summary>
        Private Property ISmartVueSceneParameters_FunctionParameters As Integer Implements ISmartVueSceneParameters.FunctionParameters
            Get
                Return FunctionParameters.Value
            End Get
            Set(value As Integer)
                FunctionParameters.Value = value
            End Set
        End Property

        Private Property ISmartVueSceneParameters_Precision As Integer Implements ISmartVueSceneParameters.Precision
            Get
                ' Precision lives in the 3-bit field, so only 0..7 fit.
                Return Options.Bits(0).Value
            End Get
            Set(value As Integer)
                ' The value goes into the 3-bit field as given, with no check here that it lies
                ' within 0..7.
                Options.Bits(0).Value = value
            End Set
        End Property

        Private Property ISmartVueSceneParameters_BlinkValue As Boolean Implements ISmartVueSceneParameters.BlinkValue
            Get
                ' Any non-zero stored bit reads as True. On write, Convert.ToInt32 turns True into
                ' 1 and False into 0, so the flag round-trips exactly.
                Return (Options.Bits(1).Value <> 0)
            End Get
            Set(value As Boolean)
                Options.Bits(1).Value = Convert.ToInt32(value)
            End Set
        End Property

        Private Property ISmartVueSceneParameters_BlinkString As Boolean Implements ISmartVueSceneParameters.BlinkString
            Get
                ' Same zero or non-zero mapping as BlinkValue, applied to the third Options field.
                Return (Options.Bits(2).Value <> 0)
            End Get
            Set(value As Boolean)
                Options.Bits(2).Value = Convert.ToInt32(value)
            End Set
        End Property

        Private Property ISmartVueSceneParameters_ConditionIndex As Integer Implements ISmartVueSceneParameters.ConditionIndex
            Get
                ' The condition index is passed through unconverted in both directions, with no
                ' check against the 4-bit width.
                Return Condition.Bits(0).Value
            End Get
            Set(value As Integer)
                Condition.Bits(0).Value = value
            End Set
        End Property

        Private Property ISmartVueSceneParameters_ReverseCondition As Boolean Implements ISmartVueSceneParameters.ReverseCondition
            Get
                ' The reverse flag is the second Condition field. A non-zero bit reads as True,
                ' and the setter writes 1 or 0.
                Return (Condition.Bits(1).Value <> 0)
            End Get
            Set(value As Boolean)
                Condition.Bits(1).Value = Convert.ToInt32(value)
            End Set
        End Property

        Private Property ISmartVueSceneParameters_EventIndex As Integer Implements ISmartVueSceneParameters.EventIndex
            Get
                ' Only the first Event field is touched, by both the getter and the setter. The
                ' second field keeps whatever value it already had.
                Return [Event].Bits(0).Value
            End Get
            Set(value As Integer)
                [Event].Bits(0).Value = value
            End Set
        End Property

        ''' <summary>
        ''' Reports the timeout in seconds, with 0 meaning none. The getter and setter convert
        ''' between that and the stored count plus scale bit.
        ''' </summary>
        Private Property ISmartVueSceneParameters_TimeOut As Integer Implements ISmartVueSceneParameters.TimeOut
            Get
                ' 127 is the stored marker for "no timeout" and is reported as 0, whatever the
                ' scale bit holds.
                If TimeOut.Bits(0).Value = 127 Then
                    Return 0
                End If
                ' With the minutes bit set, the count is scaled to seconds. For example, 5 with
                ' the bit set reads back as 300.
                If TimeOut.Bits(1).Value = 1 Then
                    ' Every count except the marker is at most 126. The longest readable timeout
                    ' is therefore 126 minutes, which is 7560 seconds, or 126 seconds with the
                    ' seconds scale.
                    Return CInt(TimeOut.Bits(0).Value * 60)
                Else
                    ' On the seconds scale the count comes back unchanged, so a stored 45 with the
                    ' bit clear reads as 45.
                    Return CInt(TimeOut.Bits(0).Value)
                End If
            End Get
            Set(value As Integer)
                ' Zero is stored as the 127 marker with the seconds scale, not as a count of 0.
                If (value = 0) Then
                    ' Both fields are written, so any earlier minutes scale is cleared. A later
                    ' read then stops at the marker check and returns 0.
                    TimeOut.Bits(0).Value = 127
                    TimeOut.Bits(1).Value = 0
                    Return
                Else
                    ' Up to 60 seconds is kept as-is. Anything longer is stored as whole minutes.
                    ' CInt rounds half to even, so 90 becomes 2 minutes and reads back as 120, and
                    ' 150 becomes 2 and reads back as 120.
                    If value > 60 Then
                        ' A result of 127 minutes collides with the no-timeout marker and reads
                        ' back as 0.
                        TimeOut.Bits(0).Value = CInt(value / 60)
                        ' The / operator gives a Double, which CInt then rounds. For example, 61
                        ' gives 1.0167, is stored as 1 minute and reads back as 60. A value above
                        ' 60 reads back unchanged only if it is a multiple of 60.
                        TimeOut.Bits(1).Value = 1
                    Else
                        ' Values from 1 to 60 keep the seconds scale and read back exactly. A
                        ' value of 60 stays 60 seconds rather than 1 minute because the test above
                        ' is strictly greater than 60.
                        TimeOut.Bits(0).Value = value
                        TimeOut.Bits(1).Value = 0
                    End If
                End If
            End Set
        End Property

        ''' <summary>
        ''' The scene number is passed through unconverted. The other five scene index members below
        ''' follow the same pattern, each on its own element.
        ''' </summary>
        Private Property ISmartVueSceneParameters_TimeOutSceneIndex As Integer Implements ISmartVueSceneParameters.TimeOutSceneIndex
            Get
                Return TimeOutScene.Value
            End Get
            Set(value As Integer)
                TimeOutScene.Value = value
            End Set
        End Property

        Private Property ISmartVueSceneParameters_NextSceneIndex As Integer Implements ISmartVueSceneParameters.NextSceneIndex
            Get
                Return NextScene.Value
            End Get
            Set(value As Integer)
                NextScene.Value = value
            End Set
        End Property

        Private Property ISmartVueSceneParameters_MenuButtonSceneIndex As Integer Implements ISmartVueSceneParameters.MenuButtonSceneIndex
            Get
                Return MenuButtonScene.Value
            End Get
            Set(value As Integer)
                MenuButtonScene.Value = value
            End Set
        End Property

        ''' <summary>
        ''' Holding and pressing the menu button use separate elements, so the two actions can lead
        ''' to different scenes.
        ''' </summary>
        Private Property ISmartVueSceneParameters_MenuButtonHoldSceneIndex As Integer Implements ISmartVueSceneParameters.MenuButtonHoldSceneIndex
            Get
                Return MenuButtonHoldScene.Value
            End Get
            Set(value As Integer)
                MenuButtonHoldScene.Value = value
            End Set
        End Property

        Private Property ISmartVueSceneParameters_UpButtonSceneIndex As Integer Implements ISmartVueSceneParameters.UpButtonSceneIndex
            Get
                Return UpButtonScene.Value
            End Get
            Set(value As Integer)
                UpButtonScene.Value = value
            End Set
        End Property

        Private Property ISmartVueSceneParameters_DownButtonSceneIndex As Integer Implements ISmartVueSceneParameters.DownButtonSceneIndex
            Get
                Return DownButtonScene.Value
            End Get
            Set(value As Integer)
                DownButtonScene.Value = value
            End Set
        End Property

        ''' <summary>
        ''' Each read builds a new SmartVueRegisterSelection from the current bits. Changing the
        ''' returned object therefore leaves the stored bits alone until it is assigned back through
        ''' this property.
        ''' </summary>
        Private Property ISmartVueSceneParameters_StringSelection As SmartVueRegisterSelection Implements ISmartVueSceneParameters.StringSelection
            Get
                ' Bits(0) is the selected value and Bits(1) is the UseRegister flag. The same
                ' split applies to every selection property below.
                Return New SmartVueRegisterSelection(CInt(StringSelection.Bits(0).Value), StringSelection.Bits(1).Value <> 0)
            End Get
            Set(value As SmartVueRegisterSelection)
                ' The setter takes both fields from the passed selection. Assigning a selection
                ' back after reading it and changing one part still rewrites both the value and
                ' the flag.
                StringSelection.Bits(0).Value = value.Value
                StringSelection.Bits(1).Value = Convert.ToInt32(value.UseRegister)
            End Set
        End Property

        Private Property ISmartVueSceneParameters_ValueSelection As SmartVueRegisterSelection Implements ISmartVueSceneParameters.ValueSelection
            Get
                ' For example, stored fields 12 and 1 read as value 12 with UseRegister True.
                ' Writing that selection back stores 12 and 1 again.
                Return New SmartVueRegisterSelection(CInt(ValueSelection.Bits(0).Value), ValueSelection.Bits(1).Value <> 0)
            End Get
            Set(value As SmartVueRegisterSelection)
                ValueSelection.Bits(0).Value = value.Value
                ValueSelection.Bits(1).Value = Convert.ToInt32(value.UseRegister)
            End Set
        End Property

        Private Property ISmartVueSceneParameters_UnitSelection As SmartVueRegisterSelection Implements ISmartVueSceneParameters.UnitSelection
            Get
                Return New SmartVueRegisterSelection(CInt(UnitSelection.Bits(0).Value), UnitSelection.Bits(1).Value <> 0)
            End Get
            Set(value As SmartVueRegisterSelection)
                UnitSelection.Bits(0).Value = value.Value
                UnitSelection.Bits(1).Value = Convert.ToInt32(value.UseRegister)
            End Set
        End Property

        Private Property ISmartVueSceneParameters_FanSpeedSelection As SmartVueRegisterSelection Implements ISmartVueSceneParameters.FanSpeedSelection
            Get
                Return New SmartVueRegisterSelection(CInt(FanSpeedSelection.Bits(0).Value), FanSpeedSelection.Bits(1).Value <> 0)
            End Get
            Set(value As SmartVueRegisterSelection)
                ' The fan speed selection is written with the same value-then-flag order as the
                ' string and value selections.
                FanSpeedSelection.Bits(0).Value = value.Value
                FanSpeedSelection.Bits(1).Value = Convert.ToInt32(value.UseRegister)
            End Set
        End Property

        Private Property ISmartVueSceneParameters_HvacSelection As SmartVueRegisterSelection Implements ISmartVueSceneParameters.HvacSelection
            Get
                Return New SmartVueRegisterSelection(CInt(HvacSelection.Bits(0).Value), HvacSelection.Bits(1).Value <> 0)
            End Get
            Set(value As SmartVueRegisterSelection)
                HvacSelection.Bits(0).Value = value.Value
                HvacSelection.Bits(1).Value = Convert.ToInt32(value.UseRegister)
            End Set
        End Property

        Private Property ISmartVueSceneParameters_OccupancySelection As SmartVueRegisterSelection Implements ISmartVueSceneParameters.OccupancySelection
            Get
                ' Occupancy uses the identical 7-bit value and 1-bit flag mapping; only the
                ' element it reads differs.
                Return New SmartVueRegisterSelection(CInt(OccupancySelection.Bits(0).Value), OccupancySelection.Bits(1).Value <> 0)
            End Get
            Set(value As SmartVueRegisterSelection)
                OccupancySelection.Bits(0).Value = value.Value
                OccupancySelection.Bits(1).Value = Convert.ToInt32(value.UseRegister)
            End Set
        End Property

        Private Property ISmartVueSceneParameters_GreenSelection As SmartVueRegisterSelection Implements ISmartVueSceneParameters.GreenSelection
            Get
                Return New SmartVueRegisterSelection(CInt(GreenSelection.Bits(0).Value), GreenSelection.Bits(1).Value <> 0)
            End Get
            Set(value As SmartVueRegisterSelection)
                GreenSelection.Bits(0).Value = value.Value
                GreenSelection.Bits(1).Value = Convert.ToInt32(value.UseRegister)
            End Set
        End Property

        Private Property ISmartVueSceneParameters_AlarmSelection As SmartVueRegisterSelection Implements ISmartVueSceneParameters.AlarmSelection
            Get
                Return New SmartVueRegisterSelection(CInt(AlarmSelection.Bits(0).Value), AlarmSelection.Bits(1).Value <> 0)
            End Get
            Set(value As SmartVueRegisterSelection)
                AlarmSelection.Bits(0).Value = value.Value
                AlarmSelection.Bits(1).Value = Convert.ToInt32(value.UseRegister)
            End Set
        End Property

        Private Property ISmartVueSceneParameters_LightSelection As SmartVueRegisterSelection Implements ISmartVueSceneParameters.LightSelection
            Get
                ' The light selection reads its own element. Changing one selection never affects
                ' the bytes of the others, since each wraps a separate element.
                Return New SmartVueRegisterSelection(CInt(LightSelection.Bits(0).Value), LightSelection.Bits(1).Value <> 0)
            End Get
            Set(value As SmartVueRegisterSelection)
                LightSelection.Bits(0).Value = value.Value
                LightSelection.Bits(1).Value = Convert.ToInt32(value.UseRegister)
            End Set
        End Property

        Private Property ISmartVueSceneParameters_BlindSelection As SmartVueRegisterSelection Implements ISmartVueSceneParameters.BlindSelection
            Get
                Return New SmartVueRegisterSelection(CInt(BlindSelection.Bits(0).Value), BlindSelection.Bits(1).Value <> 0)
            End Get
            Set(value As SmartVueRegisterSelection)
                BlindSelection.Bits(0).Value = value.Value
                BlindSelection.Bits(1).Value = Convert.ToInt32(value.UseRegister)
            End Set
        End Property

        Private Property ISmartVueSceneParameters_TemperatureSelection As SmartVueRegisterSelection Implements ISmartVueSceneParameters.TemperatureSelection
            Get
                Return New SmartVueRegisterSelection(CInt(TemperatureSelection.Bits(0).Value), TemperatureSelection.Bits(1).Value <> 0)
            End Get
            Set(value As SmartVueRegisterSelection)
                TemperatureSelection.Bits(0).Value = value.Value
                TemperatureSelection.Bits(1).Value = Convert.ToInt32(value.UseRegister)
            End Set
        End Property

        ''' <summary>
        ''' The clock selection ends the series. Like the other selections, its setter does not
        ''' check here that the value fits the 7-bit field.
        ''' </summary>
        Private Property ISmartVueSceneParameters_ClockSelection As SmartVueRegisterSelection Implements ISmartVueSceneParameters.ClockSelection
            Get
                Return New SmartVueRegisterSelection(CInt(ClockSelection.Bits(0).Value), ClockSelection.Bits(1).Value <> 0)
            End Get
            Set(value As SmartVueRegisterSelection)
                ClockSelection.Bits(0).Value = value.Value
                ClockSelection.Bits(1).Value = Convert.ToInt32(value.UseRegister)
            End Set
        End Property

#End Region
    End Class

#End Region

End Namespace
