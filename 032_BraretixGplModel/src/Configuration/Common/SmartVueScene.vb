' Models one scene of a SmartVue configuration as a node in a tree. It loads its settings and
' child scenes from XML, writes them back in the same attribute format, and compiles an
' ISmartVueSceneParameters record for each scene that has a parent. Registers and conditions are
' resolved through a SmartVueSceneManager, which reaches every node through SetSceneManager and
' the child collection's Inserted handler. AssignIndex must run on the tree before Compile,
' because navigation fields in one scene hold other scenes' Index values. Compile fills each
' record through a fixed sequence of helper calls, and later helpers overwrite button fields that
' earlier ones set, so that sequence decides the final values.
#Region "Imports"

Imports System.IO
Imports System.Xml

Imports Braretix.Gpl.Model.Compilation
Imports Braretix.Gpl.Model.ComponentModel
Imports Braretix.Shared.Serialization
Imports Braretix.Shared.Process
Imports Braretix.Shared.Xml
Imports Braretix.Shared.Tools
Imports Braretix.Shared.Collections
Imports Braretix.Shared.Properties


#End Region

Namespace Configuration.Common

  ''' <summary>
  ''' The root of a tree has no parent. It is never numbered, compiled or written as a Scene
  ''' element; only its descendants are.
  ''' </summary>
  Public Class SmartVueScene
    Inherits SerializableObject
    Implements ISmartVueEntity

    ''' <summary>
    ''' Builds a scene with the field defaults. The child collection is created with this scene as
    ''' its owner, so its Inserted and Removed events, handled below, keep the parent links.
    ''' </summary>
    Public Sub New()
      m_ChildrenScenes = New SmartVueSceneCollection(Me)
    End Sub

    '------------------------------------------------
    #Region "Constructors"

    ''' <summary>
    ''' Reads one Scene element. Each missing attribute falls back to a default, so a sparse element
    ''' still loads. The sceneManager argument only resolves registers and conditions and is not
    ''' stored, so SetSceneManager must run before ConditionValue or Compile reads m_SceneManager.
    ''' </summary>
    Public Sub New(ByVal node As XmlNode, ByVal sceneManager As SmartVueSceneManager)
      m_ChildrenScenes = New SmartVueSceneCollection(Me)
      m_Name.Value = XmlTools.GetAttributeValue("name", node, String.Empty)
      m_Text.Value = XmlTools.GetAttributeValue("text", node, String.Empty)

      m_SceneType = XmlTools.GetAttributeValue("type", node, SmartVueSceneType.NormalScene)
      m_TextLimits.Value = XmlTools.GetAttributeValue("textLimits", node, NoValueLimits)
      m_TextFilter.Value = XmlTools.GetAttributeValue("textFilter", node, NoEnumerationFilters)
      ' Value-holder attributes are encoded text such as "V5" for a literal or "R1:3" for a
      ' register. A missing attribute reads as "V0", a literal zero.
      m_SceneValue.Value = ReadSmartValueVueHolder(XmlTools.GetAttributeValue("value", node, "V0"), sceneManager)
      m_EditedSceneValue.Value = ReadSmartValueVueHolder(XmlTools.GetAttributeValue("editedValue", node, "V0"), sceneManager)
      m_TextSectionData.Value = ReadSmartValueVueHolder(XmlTools.GetAttributeValue("textSectionData", node, "V0"), sceneManager)

      ' The condition attribute is an index into sceneManager.Conditions, matching what WriteXml
      ' saves from ConditionValue.Value.Index. A missing attribute selects condition 0.
      m_ConditionValue.Value = sceneManager.Conditions(Int32.Parse(XmlTools.GetAttributeValue("condition", node, "0")))
      m_DateTimeFormat.Value = Int32.Parse(XmlTools.GetAttributeValue("dateTimeFormat", node, 0))
      m_Function.Value = XmlTools.GetAttributeValue("function", node, SmartVueSceneFunction.NormalDisplay)
      m_Precision.Value = XmlTools.GetAttributeValue("precision", node, 0)
      m_Increment.Value = XmlTools.GetAttributeValue("increment", node, 0)
      m_TimeOut.Value = XmlTools.GetAttributeValue("timeout", node, 0)
      m_Password.Value = XmlTools.GetAttributeValue("password", node, 0)
      m_ChangeRegisterValue.Value = XmlTools.GetAttributeValue("changeRegisterValue", node, 0)
      m_LowLimitValue.Value = XmlTools.GetAttributeValue("lowLimitValue", node, 0)
      m_HighLimitValue.Value = XmlTools.GetAttributeValue("highLimitValue", node, 0)
      m_LowLimitRegister.Value = ReadSmartValueVueHolder(XmlTools.GetAttributeValue("lowLimitRegister", node, "V0"), sceneManager)
      m_HighLimitRegister.Value = ReadSmartValueVueHolder(XmlTools.GetAttributeValue("highLimitRegister", node, "V0"), sceneManager)
      m_FilterRegister.Value = ReadSmartValueVueHolder(XmlTools.GetAttributeValue("filterRegister", node, "V0"), sceneManager)
      ' The stored filter bits are applied with SetSerializedValue to the BitFieldProperty the
      ' field already holds, rather than assigning a new property object.
      m_EnumerationFilterSelection.Value.SetSerializedValue(XmlTools.GetAttributeValue("enumerationFilterSelection", node, Convert.ToBase64String(New Byte(1) {})))

      m_Section = XmlTools.GetAttributeValue("section", node, SmartVueSceneSection.MainRollingScenes)

      ' Flags are stored as "1" or "0". Any text other than exactly "0", such as "1" or "true",
      ' reads as True, and a missing attribute reads as False.
      m_BlinkString.Value = IIf(XmlTools.GetAttributeValue("blinkString", node, "0") = "0", False, True)
      m_BlinkValue.Value = IIf(XmlTools.GetAttributeValue("blinkValue", node, "0") = "0", False, True)
      m_ReverseCondition.Value = IIf(XmlTools.GetAttributeValue("reverseCondition", node, "0") = "0", False, True)
      m_EditRealTime.Value = IIf(XmlTools.GetAttributeValue("editRealTime", node, "0") = "0", False, True)
      m_AllowNullValue.Value = IIf(XmlTools.GetAttributeValue("allowNullValue", node, "0") = "0", False, True)
      m_EnableLowLimit.Value = IIf(XmlTools.GetAttributeValue("enableLowLimit", node, "0") = "0", False, True)
      m_EnableHighLimit.Value = IIf(XmlTools.GetAttributeValue("enableHighLimit", node, "0") = "0", False, True)

      ' An enableLimits attribute other than "0" turns on both limits, overriding whatever
      ' enableLowLimit and enableHighLimit said.
      If IIf(XmlTools.GetAttributeValue("enableLimits", node, "0") = "0", False, True) Then
        m_EnableLowLimit.Value = True
        m_EnableHighLimit.Value = True
      End If

      m_IsLowLimitTypeStatic.Value = IIf(XmlTools.GetAttributeValue("isLowLimitTypeStatic", node, "0") = "0", False, True)
      m_IsHighLimitTypeStatic.Value = IIf(XmlTools.GetAttributeValue("isHighLimitTypeStatic", node, "0") = "0", False, True)
      m_EnableEnumerationFilter.Value = IIf(XmlTools.GetAttributeValue("enableEnumerationFilter", node, "0") = "0", False, True)
      m_IsStaticEnumerationFilter.Value = IIf(XmlTools.GetAttributeValue("isStaticEnumerationFilter", node, "0") = "0", False, True)

      ' Each icon group value passes through AddIconIndexOffset right after loading, so its
      ' literals sit at 1000 or above like the field defaults (&H3E8 is 1000). GetRegisterValue
      ' subtracts the 1000 again at compile time.
      m_EcoVue.Value = ReadSmartValueVueHolder(XmlTools.GetAttributeValue("ecoVue", node, "V0"), sceneManager)
      AddIconIndexOffset(m_EcoVue.Value)

      m_Unit.Value = ReadSmartValueVueHolder(XmlTools.GetAttributeValue("unit", node, "V0"), sceneManager)
      AddIconIndexOffset(m_Unit.Value)

      m_Occupancy.Value = ReadSmartValueVueHolder(XmlTools.GetAttributeValue("occupancy", node, "V0"), sceneManager)
      AddIconIndexOffset(m_Occupancy.Value)

      m_FanSpeed.Value = ReadSmartValueVueHolder(XmlTools.GetAttributeValue("fanSpeed", node, "V0"), sceneManager)
      AddIconIndexOffset(m_FanSpeed.Value)

      m_Temperature.Value = ReadSmartValueVueHolder(XmlTools.GetAttributeValue("temperature", node, "V0"), sceneManager)
      AddIconIndexOffset(m_Temperature.Value)

      m_HvacMode.Value = ReadSmartValueVueHolder(XmlTools.GetAttributeValue("hvacMode", node, "V0"), sceneManager)
      AddIconIndexOffset(m_HvacMode.Value)

      m_Alarm.Value = ReadSmartValueVueHolder(XmlTools.GetAttributeValue("alarm", node, "V0"), sceneManager)
      AddIconIndexOffset(m_Alarm.Value)

      m_Light.Value = ReadSmartValueVueHolder(XmlTools.GetAttributeValue("light", node, "V0"), sceneManager)
      AddIconIndexOffset(m_Light.Value)

      m_Blind.Value = ReadSmartValueVueHolder(XmlTools.GetAttributeValue("blind", node, "V0"), sceneManager)
      AddIconIndexOffset(m_Blind.Value)

      m_Clock.Value = ReadSmartValueVueHolder(XmlTools.GetAttributeValue("clock", node, "V0"), sceneManager)
      AddIconIndexOffset(m_Clock.Value)

      ' Children are read from nested Scenes/Scene elements, the layout WriteXml produces, and
      ' each child loads its own subtree recursively. Adding a child to ChildrenScenes raises
      ' Inserted, which makes this scene its parent.
      Dim scenes As XmlNodeList = node.SelectNodes("Scenes/Scene")
      For Each sceneNode As XmlNode In scenes
        ChildrenScenes.Add(New SmartVueScene(sceneNode, sceneManager))
      Next sceneNode
    End Sub

    ''' <summary>
    ''' Decodes a value-holder attribute. Text starting with "R" names a register fetched from
    ''' sceneManager.GetRegister. Any other prefix gives a literal SmartVueValueHolder built from
    ''' the text after the first character, so "V42" gives a literal 42.
    ''' </summary>
    Private Function ReadSmartValueVueHolder(ByVal value As String, ByVal sceneManager As SmartVueSceneManager) As ISmartVueValueHolder
      If value(0) = "R" Then
        Dim index As Int32
        Dim registerSection As SmartVueRegisterSection
        ' Without a colon, the number after "R" is a flat index. Values 0 to 9 select
        ' DefaultRegisters; 10 and above select StandardRegisters after subtracting 10. So "R3" is
        ' default register 3 and "R12" is standard register 2.
        If value.IndexOf(":") = -1 Then
          index = value.Substring(1)
          If index < 10 Then
            registerSection = SmartVueRegisterSection.DefaultRegisters
          Else
            index = index - 10
            registerSection = SmartVueRegisterSection.StandardRegisters
          End If
        Else
          ' With a colon, the single character after "R" is the section and the text after the
          ' colon is the index, so "R1:5" reads section 1, index 5. This is the form
          ' WriteValueHolder writes, and only one character of section is read.
          registerSection = value.Substring(1, 1)
          index = value.Substring(3)
        End If
        Return sceneManager.GetRegister(registerSection, index)
      Else
        Return New SmartVueValueHolder(value.Substring(1))
      End If
    End Function

    ''' <summary>
    ''' Raises a literal below 1000 by 1000, so 5 becomes 1005. Registers and literals already at
    ''' 1000 or more are unchanged, so reloading a saved "V1005" does not add the offset twice.
    ''' </summary>
    Private Sub AddIconIndexOffset(ByVal valueHolder As ISmartVueValueHolder)
      If Not valueHolder.UseRegister AndAlso valueHolder.ValueSelect < 1000 Then
        valueHolder.SetValueSelect(valueHolder.ValueSelect + 1000)
      End If
    End Sub

#End Region

    '------------------------------------------------
    #Region "Localization"

    ''' <summary>
    ''' Default text for TextFilter, also used when the textFilter attribute is missing.
    ''' </summary>
    Public Const NoEnumerationFilters As String = "No Filters"

    ''' <summary>
    ''' Default for TextLimits, and the text UpdateTextLimitsValue writes when neither limit is
    ''' enabled.
    ''' </summary>
    Private Const NoValueLimits As String = "No Limits"

    ''' <summary>
    ''' Format strings UpdateTextLimitsValue fills with a limit number or a register name, for
    ''' example "&gt;= 5" or "Between 5 and 30".
    ''' </summary>
    Private Const LowLimitValueConfigured = ">= {0}"
    Private Const HighLimitValueConfigured = "<= {0}"
    Private Const ValueLimitsConfigured = "Between {0} and {1}"

    ''' <summary>
    ''' Initial DateTimeFormat for a scene built without XML.
    ''' </summary>
    Private Const DefaultDateTimeFormatValue As SmartVueDateTimeFormat = SmartVueDateTimeFormat.Date

#End Region

    '-----------------------------------------------
#Region "Properties"

    ''' <summary>
    ''' Each setting is a GenericProperty owned by this scene and given a name. Compile error
    ''' messages quote that name through the property's Name.
    ''' </summary>
    Private m_Name As New GenericProperty(Of String)(Me, "Name", "Custom Scene")
    Private m_Text As New GenericProperty(Of String)(Me, "Text", String.Empty)

    ''' <summary>
    ''' Position set by AssignIndex. Other scenes' navigation fields and this scene's event index
    ''' refer to it, and it stays 0 until AssignIndex runs.
    ''' </summary>
    Public ReadOnly Property Index As Int32
      Get
        Return m_Index
      End Get
    End Property

    Public Property Text As GenericProperty(Of String)
      Get
        Return m_Text
      End Get
      Set(value As GenericProperty(Of String))
        m_Text = value
      End Set
    End Property

    Public Property TextLimits As GenericProperty(Of String)
      Get
        Return m_TextLimits
      End Get
      Set(value As GenericProperty(Of String))
        m_TextLimits = value
      End Set
    End Property

    ''' <summary>
    ''' Declared WithEvents so OnSceneValueChanged runs when the value changes. Assigning a new
    ''' GenericProperty through the SceneValue setter moves that handler to the new object.
    ''' </summary>
    Private WithEvents m_SceneValue As New GenericProperty(Of ISmartVueValueHolder)(Me, "SceneValue", New SmartVueValueHolder(0))

    Public Property SceneValue As GenericProperty(Of ISmartVueValueHolder)
      Get
        Return m_SceneValue
      End Get
      Set(value As GenericProperty(Of ISmartVueValueHolder))
        m_SceneValue = value
      End Set
    End Property

    Private m_EditedSceneValue As New GenericProperty(Of ISmartVueValueHolder)(Me, "EditedSceneValue", New SmartVueValueHolder(0))

    Public Property EditedSceneValue As GenericProperty(Of ISmartVueValueHolder)
      Get
        Return m_EditedSceneValue
      End Get
      Set(value As GenericProperty(Of ISmartVueValueHolder))
        m_EditedSceneValue = value
      End Set
    End Property

    Private m_ChangeRegisterValue As New GenericProperty(Of Int32)(Me, "ChangeRegisterValue", 0)

    Public Property ChangeRegisterValue As GenericProperty(Of Int32)
      Get
        Return m_ChangeRegisterValue
      End Get
      Set(value As GenericProperty(Of Int32))
        m_ChangeRegisterValue = value
      End Set
    End Property

    Public Property TextSectionData As GenericProperty(Of ISmartVueValueHolder)
      Get
        Return m_TextSectionData
      End Get
      Set(value As GenericProperty(Of ISmartVueValueHolder))
        m_TextSectionData = value
      End Set
    End Property


    ''' <summary>
    ''' Chooses between the two event indexes used for DefaultRegisters(9) in CompileEditingScene,
    ''' and is written into Precision for EditDateTime scenes.
    ''' </summary>
    Private m_DateTimeFormat As New GenericProperty(Of SmartVueDateTimeFormat)(Me, "DateTimeFormat", DefaultDateTimeFormatValue)

    ''' <summary>
    ''' The attribute names the two private methods at the end of the class, which replace an
    ''' undefined format value with Date.
    ''' </summary>
    <PropertyValueConversion("CanConvertDateTimeFormat", "ConvertDateTimeFormat")>
    Public Property DateTimeFormat As GenericProperty(Of SmartVueDateTimeFormat)
      Get
        Return m_DateTimeFormat
      End Get
      Set(value As GenericProperty(Of SmartVueDateTimeFormat))
        m_DateTimeFormat = value
      End Set
    End Property

    ''' <summary>
    ''' Precision value that CompileOptions rejects in editing scenes. CompileEditingScene leaves
    ''' out the increment when precision has this value.
    ''' </summary>
    Public Const PrecisionAuto As Int32 = 7
    Private m_Precision As New GenericProperty(Of Int32)(Me, "Precision", 0)

    Public Property Precision As GenericProperty(Of Int32)
      Get
        Return m_Precision
      End Get
      Set(value As GenericProperty(Of Int32))
        m_Precision = value
      End Set
    End Property

    Private m_Increment As New GenericProperty(Of Int32)(Me, "Increment", 0)

    Public Property Increment As GenericProperty(Of Int32)
      Get
        Return m_Increment
      End Get
      Set(value As GenericProperty(Of Int32))
        m_Increment = value
      End Set
    End Property

    Private m_EnumerationFilterIconRange As New GenericProperty(Of SmartVueIconRange)(Me, "EnumerationFilterIconRange", SmartVueIconRange.None)

    Public Property EnumerationFilterIconRange As GenericProperty(Of SmartVueIconRange)
      Get
        Return m_EnumerationFilterIconRange
      End Get
      Set(value As GenericProperty(Of SmartVueIconRange))
        m_EnumerationFilterIconRange = value
      End Set
    End Property

    Private m_Password As New GenericProperty(Of Int32)(Me, "Password", 0)

    Public Property Password As GenericProperty(Of Int32)
      Get
        Return m_Password
      End Get
      Set(value As GenericProperty(Of Int32))
        m_Password = value
      End Set
    End Property

    ''' <summary>
    ''' Created without a default value; the getter fills it on first read.
    ''' </summary>
    Private m_ConditionValue As New GenericProperty(Of SmartVueCondition)(Me, "ConditionValue")

    Public Property ConditionValue As GenericProperty(Of SmartVueCondition)
      Get
        ' A scene built without XML has no condition yet, so the first read assigns the manager's
        ' condition 0. If m_SceneManager is still Nothing, this read throws.
        If m_ConditionValue.Value Is Nothing Then
          m_ConditionValue.Value = m_SceneManager.Conditions(0)
        End If
        Return m_ConditionValue
      End Get
      Set(value As GenericProperty(Of SmartVueCondition))
        m_ConditionValue = value
      End Set
    End Property

    Private m_ReverseCondition As New GenericProperty(Of Boolean)(Me, "ReverseCondition")

    Public Property ReverseCondition As GenericProperty(Of Boolean)
      Get
        Return m_ReverseCondition
      End Get
      Set(value As GenericProperty(Of Boolean))
        m_ReverseCondition = value
      End Set
    End Property

    Private m_TimeOut As New GenericProperty(Of Int32)(Me, "Timeout", 0)

    Public Property Timeout As GenericProperty(Of Int32)
      Get
        Return m_TimeOut
      End Get
      Set(value As GenericProperty(Of Int32))
        m_TimeOut = value
      End Set
    End Property

    Private m_TextFilter As New GenericProperty(Of String)(Me, "TextFilter", NoEnumerationFilters)

    Public Property TextFilter As GenericProperty(Of String)
      Get
        Return m_TextFilter
      End Get
      Set(value As GenericProperty(Of String))
        m_TextFilter = value
      End Set
    End Property

    Private m_EnableEnumerationFilter As New GenericProperty(Of Boolean)(Me, "EnableEnumerationFilter", False)

    Public Property EnableEnumerationFilter As GenericProperty(Of Boolean)
      Get
        Return m_EnableEnumerationFilter
      End Get
      Set(value As GenericProperty(Of Boolean))
        m_EnableEnumerationFilter = value
      End Set
    End Property

    ''' <summary>
    ''' A static filter compiles from the bits in EnumerationFilterSelection; a non-static filter
    ''' points at FilterRegister instead.
    ''' </summary>
    Private m_IsStaticEnumerationFilter As New GenericProperty(Of Boolean)(Me, "IsStaticEnumerationFilter", True)

    Public Property IsStaticEnumerationFilter As GenericProperty(Of Boolean)
      Get
        Return m_IsStaticEnumerationFilter
      End Get
      Set(value As GenericProperty(Of Boolean))
        m_IsStaticEnumerationFilter = value
      End Set
    End Property

    Private m_FilterRegister As New GenericProperty(Of ISmartVueValueHolder)(Me, "FilterRegister", New SmartVueValueHolder(0))

    Public Property FilterRegister As GenericProperty(Of ISmartVueValueHolder)
      Get
        Return m_FilterRegister
      End Get
      Set(value As GenericProperty(Of ISmartVueValueHolder))
        m_FilterRegister = value
      End Set
    End Property

    ''' <summary>
    ''' A 15-bit field with one bit per selectable item. It compiles to two bytes, with the top bit
    ''' of the high byte cleared.
    ''' </summary>
    Private m_EnumerationFilterSelection As New GenericProperty(Of BitFieldProperty)(Me, "EnumerationFilterSelection", New BitFieldProperty(Me, "FilterSelectionBits", 15))

    Public Property EnumerationFilterSelection As GenericProperty(Of BitFieldProperty)
      Get
        Return m_EnumerationFilterSelection
      End Get
      Set(value As GenericProperty(Of BitFieldProperty))
        m_EnumerationFilterSelection = value
      End Set
    End Property

    ''' <summary>
    ''' Navigation group of the scene. CompileSceneChanges chooses the button wiring from it, and
    ''' the first/last lookups search within it.
    ''' </summary>
    Private m_Section As SmartVueSceneSection

    Public Property Section As SmartVueSceneSection
      Get
        Return m_Section
      End Get
      Set(value As SmartVueSceneSection)
        m_Section = value
      End Set
    End Property

    ''' <summary>
    ''' m_Index is set only by AssignIndex, m_SceneManager only by SetSceneManager, and
    ''' m_ParentScene only by SetParentScene from the child collection handlers.
    ''' </summary>
    Private m_Index As Int32
    Private m_SceneManager As SmartVueSceneManager
    Private m_ParentScene As SmartVueScene

    Private m_BlinkString As New GenericProperty(Of Boolean)(Me, "BlinkString")

    Public Property BlinkString As GenericProperty(Of Boolean)
      Get
        Return m_BlinkString
      End Get
      Set(value As GenericProperty(Of Boolean))
        m_BlinkString = value
      End Set
    End Property

    Private m_TextSectionData As New GenericProperty(Of ISmartVueValueHolder)(Me, "TextSectionData", New SmartVueValueHolder(0))
    Private m_TextLimits As New GenericProperty(Of String)(Me, "TextLimits", NoValueLimits)

    Private m_EnableLowLimit As New GenericProperty(Of Boolean)(Me, "EnableLowLimit", False)

    Public Property EnableLowLimit As GenericProperty(Of Boolean)
      Get
        Return m_EnableLowLimit
      End Get
      Set(value As GenericProperty(Of Boolean))
        m_EnableLowLimit = value
      End Set
    End Property

    Private m_EnableHighLimit As New GenericProperty(Of Boolean)(Me, "EnableHighLimit", False)

    Public Property EnableHighLimit As GenericProperty(Of Boolean)
      Get
        Return m_EnableHighLimit
      End Get
      Set(value As GenericProperty(Of Boolean))
        m_EnableHighLimit = value
      End Set
    End Property

    ''' <summary>
    ''' A static limit compiles the literal LowLimitValue or HighLimitValue; a non-static one
    ''' compiles the matching limit register.
    ''' </summary>
    Private m_IsLowLimitTypeStatic As New GenericProperty(Of Boolean)(Me, "IsLowLimitTypeStatic", True)

    Public Property IsLowLimitTypeStatic As GenericProperty(Of Boolean)
      Get
        Return m_IsLowLimitTypeStatic
      End Get
      Set(value As GenericProperty(Of Boolean))
        m_IsLowLimitTypeStatic = value
      End Set
    End Property

    Private m_IsHighLimitTypeStatic As New GenericProperty(Of Boolean)(Me, "IsHighLimitTypeStatic", True)

    Public Property IsHighLimitTypeStatic As GenericProperty(Of Boolean)
      Get
        Return m_IsHighLimitTypeStatic
      End Get
      Set(value As GenericProperty(Of Boolean))
        m_IsHighLimitTypeStatic = value
      End Set
    End Property

    Private m_LowLimitValue As New GenericProperty(Of Int32)(Me, "LowLimitValue", 0)

    Public Property LowLimitValue As GenericProperty(Of Int32)
      Get
        Return m_LowLimitValue
      End Get
      Set(value As GenericProperty(Of Int32))
        m_LowLimitValue = value
      End Set
    End Property

    Private m_HighLimitValue As New GenericProperty(Of Int32)(Me, "HighLimitValue", 0)

    Public Property HighLimitValue As GenericProperty(Of Int32)
      Get
        Return m_HighLimitValue
      End Get
      Set(value As GenericProperty(Of Int32))
        m_HighLimitValue = value
      End Set
    End Property

    Private m_LowLimitRegister As New GenericProperty(Of ISmartVueValueHolder)(Me, "LowLimitRegister", New SmartVueValueHolder(0))

    Public Property LowLimitRegister As GenericProperty(Of ISmartVueValueHolder)
      Get
        Return m_LowLimitRegister
      End Get
      Set(value As GenericProperty(Of ISmartVueValueHolder))
        m_LowLimitRegister = value
      End Set
    End Property

    Private m_HighLimitRegister As New GenericProperty(Of ISmartVueValueHolder)(Me, "HighLimitRegister", New SmartVueValueHolder(0))

    Public Property HighLimitRegister As GenericProperty(Of ISmartVueValueHolder)
      Get
        Return m_HighLimitRegister
      End Get
      Set(value As GenericProperty(Of ISmartVueValueHolder))
        m_HighLimitRegister = value
      End Set
    End Property

    Private m_BlinkValue As New GenericProperty(Of Boolean)(Me, "BlinkValue")

    Public Property BlinkValue As GenericProperty(Of Boolean)
      Get
        Return m_BlinkValue
      End Get
      Set(value As GenericProperty(Of Boolean))
        m_BlinkValue = value
      End Set
    End Property

    Private m_EditRealTime As New GenericProperty(Of Boolean)(Me, "EditRealTime")

    Public Property EditRealTime As GenericProperty(Of Boolean)
      Get
        Return m_EditRealTime
      End Get
      Set(value As GenericProperty(Of Boolean))
        m_EditRealTime = value
      End Set
    End Property

    Private m_AllowNullValue As New GenericProperty(Of Boolean)(Me, "AllowNullValue")

    Public Property AllowNullValue As GenericProperty(Of Boolean)
      Get
        Return m_AllowNullValue
      End Get
      Set(value As GenericProperty(Of Boolean))
        m_AllowNullValue = value
      End Set
    End Property

    Public ReadOnly Property SceneManager As SmartVueSceneManager
      Get
        Return m_SceneManager
      End Get
    End Property

    Private m_SceneType As SmartVueSceneType = SmartVueSceneType.NormalScene

    Public Property SceneType As SmartVueSceneType
      Get
        Return m_SceneType
      End Get
      Set(value As SmartVueSceneType)
        m_SceneType = value
      End Set
    End Property

    Private m_Function As New GenericProperty(Of SmartVueSceneFunction)(Me, "SceneFunction", SmartVueSceneFunction.NormalDisplay)

    Public Property SceneFunction As GenericProperty(Of SmartVueSceneFunction)
      Get
        Return m_Function
      End Get
      Set(value As GenericProperty(Of SmartVueSceneFunction))
        m_Function = value
      End Set
    End Property

    ''' <summary>
    ''' WithEvents so ChildScenes_Inserted and ChildScenes_Removed keep parent and manager links in
    ''' step with the collection.
    ''' </summary>
    Private WithEvents m_ChildrenScenes As SmartVueSceneCollection

    Public ReadOnly Property ChildrenScenes As SmartVueSceneCollection
      Get
        Return m_ChildrenScenes
      End Get
    End Property

    Public ReadOnly Property ParentScene As SmartVueScene
      Get
        Return m_ParentScene
      End Get
    End Property

    ''' <summary>
    ''' Icon fields default to the literal 1000 (&amp;H3E8), which GetRegisterValue compiles as 0.
    ''' </summary>
    Private m_EcoVue As New GenericProperty(Of ISmartVueValueHolder)(Me, "EcoVue", New SmartVueValueHolder(&H3E8))

    Public ReadOnly Property EcoVue As GenericProperty(Of ISmartVueValueHolder)
      Get
        Return m_EcoVue
      End Get
    End Property

    Private m_Unit As New GenericProperty(Of ISmartVueValueHolder)(Me, "UnitIcon", New SmartVueValueHolder(&H3E8))

    Public ReadOnly Property UnitIcon As GenericProperty(Of ISmartVueValueHolder)
      Get
        Return m_Unit
      End Get
    End Property

    Private m_Occupancy As New GenericProperty(Of ISmartVueValueHolder)(Me, "Occupancy", New SmartVueValueHolder(&H3E8))

    Public ReadOnly Property Occupancy As GenericProperty(Of ISmartVueValueHolder)
      Get
        Return m_Occupancy
      End Get
    End Property

    Private m_FanSpeed As New GenericProperty(Of ISmartVueValueHolder)(Me, "FanSpeed", New SmartVueValueHolder(&H3E8))

    Public ReadOnly Property FanSpeed As GenericProperty(Of ISmartVueValueHolder)
      Get
        Return m_FanSpeed
      End Get
    End Property

    Private m_Temperature As New GenericProperty(Of ISmartVueValueHolder)(Me, "Temperature", New SmartVueValueHolder(&H3E8))

    Public ReadOnly Property Temperature As GenericProperty(Of ISmartVueValueHolder)
      Get
        Return m_Temperature
      End Get
    End Property

    Private m_HvacMode As New GenericProperty(Of ISmartVueValueHolder)(Me, "HvacMode", New SmartVueValueHolder(&H3E8))

    Public ReadOnly Property HvacMode As GenericProperty(Of ISmartVueValueHolder)
      Get
        Return m_HvacMode
      End Get
    End Property

    Private m_Alarm As New GenericProperty(Of ISmartVueValueHolder)(Me, "Alarm", New SmartVueValueHolder(&H3E8))

    Public ReadOnly Property Alarm As GenericProperty(Of ISmartVueValueHolder)
      Get
        Return m_Alarm
      End Get
    End Property

    Private m_Light As New GenericProperty(Of ISmartVueValueHolder)(Me, "Light", New SmartVueValueHolder(&H3E8))

    Public ReadOnly Property Light As GenericProperty(Of ISmartVueValueHolder)
      Get
        Return m_Light
      End Get
    End Property

    Private m_Blind As New GenericProperty(Of ISmartVueValueHolder)(Me, "Blind", New SmartVueValueHolder(&H3E8))

    Public ReadOnly Property Blind As GenericProperty(Of ISmartVueValueHolder)
      Get
        Return m_Blind
      End Get
    End Property

    Private m_Clock As New GenericProperty(Of ISmartVueValueHolder)(Me, "Clock", New SmartVueValueHolder(&H3E8))

    Public ReadOnly Property Clock As GenericProperty(Of ISmartVueValueHolder)
      Get
        Return m_Clock
      End Get
    End Property

#End Region

    '-------------------------------------------------------
#Region "Compilation"

    ''' <summary>
    ''' Gives the manager to this scene and to every descendant, depth first. Children added later
    ''' receive it from ChildScenes_Inserted instead.
    ''' </summary>
    Friend Sub SetSceneManager(ByVal manager As SmartVueSceneManager)
      m_SceneManager = manager
      For Each c As SmartVueScene In ChildrenScenes
        c.SetSceneManager(manager)
      Next
    End Sub
    ''' <summary>
    ''' Called from the child collection handlers. A parent of Nothing marks the root or a detached
    ''' scene.
    ''' </summary>
    Friend Sub SetParentScene(ByVal scene As SmartVueScene)
      m_ParentScene = scene
    End Sub

    ''' <summary>
    ''' Numbers a subtree. Called with recursive True, it first gives each direct child the next
    ''' number, then descends into each child in turn, so siblings are numbered before any
    ''' descendant. Starting at 0 with root children A and B, where A has A1 and A2: A=0, B=1, A1=2,
    ''' A2=3. Compile walks the tree in the same order.
    ''' </summary>
    Friend Sub AssignIndex(ByRef currentIndex As Int32, ByVal recursive As Boolean)
      If Not recursive AndAlso Not ParentScene Is Nothing Then
        m_Index = currentIndex
        currentIndex += 1
      End If

      ' The recursive pass never numbers this scene itself; that number came from the parent's
      ' non-recursive call.
      If recursive Then
        For Each c As SmartVueScene In ChildrenScenes
          c.AssignIndex(currentIndex, False)
        Next
        For Each c As SmartVueScene In ChildrenScenes
          c.AssignIndex(currentIndex, True)
        Next
      End If
    End Sub

    ''' <summary>
    ''' A non-recursive call compiles this scene if it has a parent. A recursive call compiles the
    ''' children with the same two loops as AssignIndex, so records reach output.Scenes in index
    ''' order. CompileSceneChanges sets the navigation first. The limit, password, change-register
    ''' and register helpers that follow overwrite some of the same button fields.
    ''' </summary>
    Friend Sub Compile(ByVal toResource As ISmartVueSceneConfigurationResource, ByVal output As SmartVueCompilationOutput, ByVal recursive As Boolean)
      Dim sceneProperty As ISmartVueSceneParameters
      If Not recursive AndAlso Not ParentScene Is Nothing Then
        sceneProperty = output.CreateSceneParameters(Name.Value)
        CompileSceneString(toResource, sceneProperty, output)
        CompileSceneIcon(toResource, sceneProperty, output)
        CompileSceneChanges(toResource, sceneProperty)

        ' Editing scenes get flag bits and an event index here; every other scene starts with
        ' FunctionParameters at 0.
        If SmartVueSceneManager.IsEditingScene(Me) Then
          CompileEditingScene(sceneProperty, output)
        Else
          sceneProperty.FunctionParameters = 0
        End If

        ' Text section values 3, 5 and 6 are also ORed into the function parameters, and
        ' CompileSceneString maps these same values to the DefaultRegisters(9) string. For
        ' ChangeRegister, CompileChangeRegister later resets FunctionParameters to 0, so these
        ' bits do not remain there.
        If m_TextSectionData.Value.ValueSelect = 3 OrElse m_TextSectionData.Value.ValueSelect = 6 OrElse m_TextSectionData.Value.ValueSelect = 5 Then
          sceneProperty.FunctionParameters = sceneProperty.FunctionParameters Or m_TextSectionData.Value.ValueSelect
        End If

        ' Edit functions take their up and down fields from the limits, replacing the navigation
        ' values set by CompileSceneChanges.
        If m_Function.Value = SmartVueSceneFunction.EditWithUpAndDown OrElse
           m_Function.Value = SmartVueSceneFunction.DisplayEditWithUpAndDown OrElse
           m_Function.Value = SmartVueSceneFunction.EditInternalConfiguration Then
          CompileLimits(sceneProperty, output)
        ElseIf m_Function.Value = SmartVueSceneFunction.PasswordValidation Then
          CompilePassword(sceneProperty, output)
        ElseIf m_Function.Value = SmartVueSceneFunction.ChangeRegister Then
          CompileChangeRegister(sceneProperty, output)
        End If

        CompileTimeout(sceneProperty, output)
        ' SceneFunction is written after the function-specific helpers. CompileOptions runs before
        ' CompileEditDateTime, so an EditDateTime scene ends with the date/time format in
        ' Precision.
        sceneProperty.SceneFunction = m_Function.Value
        CompileOptions(sceneProperty, output)

        If m_Function.Value = SmartVueSceneFunction.EditDateTime Then
          CompileEditDateTime(sceneProperty, output)
        End If

        ' Register compilation runs last, so for enumeration and icon-group functions its up/down
        ' mask bytes replace any earlier button values.
        CompileSceneCondition(sceneProperty, output)
        CompileSceneRegister(sceneProperty, output)

        ' If adding the record throws, the exception becomes a critical error on this scene and
        ' the remaining scenes still compile.
        Try
          output.Scenes.Add(sceneProperty)
        Catch ex As Exception
          output.AddError(ex.Message, ErrorSeverity.Critical, Me)
        End Try
      End If

      If recursive Then
        For Each c As SmartVueScene In ChildrenScenes
          c.Compile(toResource, output, False)
        Next
        For Each c As SmartVueScene In ChildrenScenes
          c.Compile(toResource, output, True)
        Next
      End If
    End Sub

    ''' <summary>
    ''' Set the bit that should be 1 when a menu sub menu or main scene page is edited in real time.
    ''' </summary>
    ''' <param name="sceneProperty"></param>
    ''' <param name="output"></param>
    ''' <remarks></remarks>
    Private Sub CompileEditingScene(ByVal sceneProperty As ISmartVueSceneParameters, ByVal output As SmartVueCompilationOutput)
      ' Builds the flag byte. It sets 128 unless the type is WirelessCommissioning, 16 for
      ' AllowNullValue, 32 for EditRealTime, 1 for AdjustContrast and 2 for
      ' AdjustMotionSensitivity. Other types also OR in Increment unless precision is
      ' PrecisionAuto. A normal edit scene with real-time editing, increment 5 and precision 1
      ' gives 128 Or 32 Or 5 = 165.
      sceneProperty.FunctionParameters = IIf(m_SceneType = SmartVueSceneType.WirelessCommissioning, 0, 128) Or
                                         IIf(m_AllowNullValue.Value, 16, 0) Or
                                         IIf(m_EditRealTime.Value, 32, 0) Or
                                         IIf(m_SceneType = SmartVueSceneType.AdjustContrast, 1, 0) Or
                                         IIf(m_SceneType = SmartVueSceneType.AdjustMotionSensitivity, 2, 0) Or
                                         IIf(m_SceneType <> SmartVueSceneType.AdjustContrast AndAlso m_SceneType <> SmartVueSceneType.AdjustMotionSensitivity AndAlso Precision.Value <> 7, m_Increment.Value, 0)
      ' Picks the event index by comparing the edited register by reference. Default registers 7,
      ' 8 and 9 and constant register 1 map to fixed codes; register 9 has one code for Time
      ' format and another otherwise. Any other value uses this scene's own Index.
      If m_SceneValue.Value Is m_SceneManager.DefaultRegisters(7) Then
        sceneProperty.EventIndex = &HFE
      ElseIf m_SceneValue.Value Is m_SceneManager.DefaultRegisters(8) Then
        sceneProperty.EventIndex = &H7F
      ElseIf m_SceneValue.Value Is m_SceneManager.DefaultRegisters(9) Then
        If m_DateTimeFormat.Value = SmartVueDateTimeFormat.Time Then
          sceneProperty.EventIndex = &H7C
        Else
          sceneProperty.EventIndex = &H7D
        End If
      ElseIf m_SceneValue.Value Is m_SceneManager.ConstantRegisters(1) Then
        sceneProperty.EventIndex = &H7B
      Else
        sceneProperty.EventIndex = Index
      End If
    End Sub


    ''' <summary>
    ''' Each limit compiles to a literal, to a register index with bit &amp;H80 set, or to &amp;H7F
    ''' when disabled. Low goes into the down-button field and high into the up-button field; a
    ''' non-static limit on register index 4 gives &amp;H84. An invalid register (-1) records an
    ''' error and leaves the field unchanged.
    ''' </summary>
    Private Sub CompileLimits(ByVal sceneProperty As ISmartVueSceneParameters, ByVal output As SmartVueCompilationOutput)
      If m_EnableLowLimit.Value Then
        If m_IsLowLimitTypeStatic.Value Then
          sceneProperty.DownButtonSceneIndex = m_LowLimitValue.Value
        ElseIf m_LowLimitRegister.Value.ValueSelect = -1 Then
          output.AddError(String.Format("The register used for the field {0} is invalid.", m_LowLimitRegister.Name), ErrorSeverity.Critical, Me)
        Else
          sceneProperty.DownButtonSceneIndex = &H80 Or m_LowLimitRegister.Value.ValueSelect
        End If
      Else
        sceneProperty.DownButtonSceneIndex = &H7F
      End If
      If m_EnableHighLimit.Value Then
        If m_IsHighLimitTypeStatic.Value Then
          sceneProperty.UpButtonSceneIndex = m_HighLimitValue.Value
        ElseIf m_HighLimitRegister.Value.ValueSelect = -1 Then
          output.AddError(String.Format("The register used for the field {0} is invalid.", m_HighLimitRegister.Name), ErrorSeverity.Critical, Me)
        Else
          sceneProperty.UpButtonSceneIndex = &H80 Or m_HighLimitRegister.Value.ValueSelect
        End If
      Else
        sceneProperty.UpButtonSceneIndex = &H7F
      End If
    End Sub

    ''' <summary>
    ''' Validates that the first two bytes are used for the password.
    ''' </summary>
    ''' <param name="sceneProperty"></param>
    ''' <param name="output"></param>
    ''' <remarks></remarks>
    Private Sub CompilePassword(ByVal sceneProperty As ISmartVueSceneParameters, ByVal output As SmartVueCompilationOutput)
      ' The first two bytes that BinaryConverter.GetBytes returns for the password go into the up
      ' and down fields.
      Dim bytes() As Byte = BinaryConverter.GetBytes(m_Password.Value)
      sceneProperty.UpButtonSceneIndex = bytes(0)
      sceneProperty.DownButtonSceneIndex = bytes(1)
      ' NextSceneIndex was already set by CompileSceneChanges, so Menu follows the same target as
      ' Next. A long press opens the first main rolling scene when there is one.
      sceneProperty.MenuButtonSceneIndex = sceneProperty.NextSceneIndex
      Dim scene As SmartVueScene = m_SceneManager.GetFirstSceneOfSection(SmartVueSceneSection.MainRollingScenes, Nothing)
      If Not scene Is Nothing Then
        sceneProperty.MenuButtonHoldSceneIndex = scene.Index
      End If

      ' GetFirstSceneOfSection for this scene's section and parent must return this scene.
      ' CompileMenuSceneChanges depends on that placement when it skips a password scene by adding
      ' 1 to its index.
      If m_SceneManager.GetFirstSceneOfSection(m_Section, m_ParentScene) IsNot Me Then
        output.AddError("The Password scene must be the first scene in a menu or a sub-menu.", ErrorSeverity.Critical, Me)
      End If
    End Sub

    Private Sub CompileEditDateTime(ByVal sceneProperty As ISmartVueSceneParameters, ByVal output As SmartVueCompilationOutput)
      ' Runs after CompileOptions, so the date/time format replaces the precision written there.
      sceneProperty.Precision = DateTimeFormat.Value
    End Sub

    Private Sub CompileChangeRegister(ByVal sceneProperty As ISmartVueSceneParameters, ByVal output As SmartVueCompilationOutput)
      ' MenuButtonSceneIndex still holds the navigation target from CompileSceneChanges, which the
      ' timeout copies. CompileSceneRegister later replaces both menu fields with the register and
      ' the value to write.
      sceneProperty.TimeOutSceneIndex = sceneProperty.MenuButtonSceneIndex
      sceneProperty.FunctionParameters = 0
    End Sub

    Private Sub CompileTimeout(ByVal sceneProperty As ISmartVueSceneParameters, ByVal output As SmartVueCompilationOutput)
      sceneProperty.TimeOut = m_TimeOut.Value
    End Sub

    Private Sub CompileOptions(ByVal sceneProperty As ISmartVueSceneParameters, ByVal output As SmartVueCompilationOutput)
      ' Auto precision is rejected for editing scenes. In that case neither the precision nor the
      ' blink flags are written.
      If m_Precision.Value = PrecisionAuto AndAlso SmartVueSceneManager.IsEditingScene(Me) Then
        output.AddError(String.Format("The decimals value cannot be set to Auto when used in an edit scene."), ErrorSeverity.Critical, Me)
      Else
        ' WirelessCommissioning scenes compile with precision 1 whatever Precision holds.
        If SceneType = SmartVueSceneType.WirelessCommissioning Then
          sceneProperty.Precision = 1
        Else
          sceneProperty.Precision = m_Precision.Value
        End If

        sceneProperty.BlinkValue = m_BlinkValue.Value
        sceneProperty.BlinkString = m_BlinkString.Value
      End If
    End Sub

    Private Sub CompileSceneCondition(ByVal sceneProperty As ISmartVueSceneParameters, ByVal output As SmartVueCompilationOutput)
      ' Condition index -1 marks an invalid condition. The error is recorded, and neither the
      ' condition nor the reverse flag is written.
      If ConditionValue.Value.Index = -1 Then
        output.AddError(String.Format("The condition used for the scene {0} is invalid.", Name.Value), ErrorSeverity.Critical, Me)
        Return
      End If
      sceneProperty.ConditionIndex = ConditionValue.Value.Index
      sceneProperty.ReverseCondition = m_ReverseCondition.Value
    End Sub

    ''' <summary>
    ''' Some scene do not use the variable register parameter to save a selected icon register.
    ''' </summary>
    ''' <param name="sceneProperty"></param>
    ''' <param name="output"></param>
    ''' <remarks></remarks>
    Private Sub CompileSceneRegister(ByVal sceneProperty As ISmartVueSceneParameters, ByVal output As SmartVueCompilationOutput)
      ' Chooses where the scene value goes, based on the function. selectableItems stays 0 unless
      ' an enumeration register or icon register supplies a count, and it sizes the mask built by
      ' CompileSceneValidityBitFieldRegister.
      Dim selectableItems As UInt16
      Select Case m_Function.Value
        Case SmartVueSceneFunction.SelectStringEnumeration, SmartVueSceneFunction.SelectValueEnumeration
          ' The member count is read only when the scene value is an enumeration register that has
          ' an enumeration assigned.
          If TypeOf m_SceneValue.Value Is SmartVueEnumRegister AndAlso CType(m_SceneValue.Value, SmartVueEnumRegister).EnumerationValue.Value IsNot Nothing Then
            selectableItems = CType(m_SceneValue.Value, SmartVueEnumRegister).EnumerationValue.Value.Members.Count
          End If
          ' A string enumeration puts the register into StringSelection. CompileSceneString placed
          ' this scene's text in ValueSelection for the same function, so the two do not collide.
          If m_Function.Value = SmartVueSceneFunction.SelectStringEnumeration Then
            sceneProperty.StringSelection = GetRegisterValue(m_SceneValue, output)
          Else
            sceneProperty.ValueSelection = GetRegisterValue(m_SceneValue, output)
          End If
          CompileSceneValidityBitFieldRegister(sceneProperty, selectableItems, output)
        Case SmartVueSceneFunction.SelectUnitIconGroup, SmartVueSceneFunction.SelectFanSpeedIconGroup, SmartVueSceneFunction.SelectHvacModeIconGroup,
                    SmartVueSceneFunction.SelectOccupancyIconGroup, SmartVueSceneFunction.SelectEcoVueIconGroup, SmartVueSceneFunction.SelectAlarmIconGroup,
                    SmartVueSceneFunction.SelectLightIconGroup, SmartVueSceneFunction.SelectBlindIconGroup, SmartVueSceneFunction.SelectTemperatureIconGroup, SmartVueSceneFunction.SelectClockIconGroup
          ' Icon-group functions write the scene value into the matching icon selection, replacing
          ' what CompileSceneIcon set from the icon field. They return the number of selectable
          ' icons for the mask.
          selectableItems = CompileSceneIconRegiser(sceneProperty, output)
          CompileSceneIconRegiser(sceneProperty, output)
          CompileSceneValidityBitFieldRegister(sceneProperty, selectableItems, output)
        ' ChangeRegister puts the target register into the menu field and the value to write into
        ' the long-press field.
        Case SmartVueSceneFunction.ChangeRegister
          sceneProperty.MenuButtonSceneIndex = GetRegisterValue(m_SceneValue, output).Value
          sceneProperty.MenuButtonHoldSceneIndex = m_ChangeRegisterValue.Value
        Case Else
          ' For display and edit functions the unit icon must suit the scene register's unit. The
          ' check returns False only after confirming the scene value is a SmartVueValueRegister.
          Dim selectedRegisterUnit As SmartVueUnit = SmartVueUnit.NoUnits
          If Not IsSceneIconCompatibleWithRegisterIcon(selectedRegisterUnit) Then
            Dim registerName As String = CType(m_SceneValue.Value, SmartVueRegister).Name.Value
            output.AddError(String.Format("The unit selected for this scene must match the associated '{0}' unit.", registerName), ErrorSeverity.Critical, Me)
          End If

          sceneProperty.ValueSelection = GetRegisterValue(m_SceneValue, output)
          ' An edited-value register goes into the long-press field with bit &H80, so register 6
          ' gives &H86. It may not be the same register object as the scene value, except
          ' DefaultRegisters(8).
          If (m_EditedSceneValue.Value.UseRegister) Then
            If m_EditedSceneValue.Value.ValueSelect = -1 Then
              output.AddError(String.Format("The register used for the field {0} is invalid.", m_EditedSceneValue.Name), ErrorSeverity.Critical, Me)
            ElseIf m_SceneValue.Value.UseRegister AndAlso m_SceneValue.Value Is m_EditedSceneValue.Value AndAlso Not m_SceneValue.Value Is m_SceneManager.DefaultRegisters(8) Then
              output.AddError(String.Format("The register used for the fields {0} and {1} cannot be the same.", m_SceneValue.Name, m_EditedSceneValue.Name), ErrorSeverity.Critical, Me)
            Else
              sceneProperty.MenuButtonHoldSceneIndex = m_EditedSceneValue.Value.ValueSelect Or &H80
            End If
          End If
      End Select

    End Sub

    ''' <summary>
    ''' Fetch the icon group save in the scene value field.
    ''' Save this icon group in a local variable to compile it in an other scene.
    ''' </summary>
    ''' <param name="sceneProperty"></param>
    ''' <param name="output"></param>
    ''' <remarks></remarks>
    Private Function CompileSceneIconRegiser(ByVal sceneProperty As ISmartVueSceneParameters, ByVal output As SmartVueCompilationOutput) As Int32
      ' Returns 0 when the scene value is not an icon register, since a Function that reaches its
      ' end returns its type's default. Unit icons take the count from the register. Other groups
      ' take the icon type's SmartVueSelectableIconAttribute count minus the register's Offset, so
      ' 8 icons with offset 2 give 6.
      Dim iconType As Type = Nothing
      Select Case m_Function.Value
        Case SmartVueSceneFunction.SelectUnitIconGroup
          iconType = GetType(SmartVueUnitIcon)
          sceneProperty.UnitSelection = GetRegisterValue(m_SceneValue, output)
        Case SmartVueSceneFunction.SelectFanSpeedIconGroup
          iconType = GetType(SmartVueFanSpeedIcon)
          sceneProperty.FanSpeedSelection = GetRegisterValue(m_SceneValue, output)
        Case SmartVueSceneFunction.SelectHvacModeIconGroup
          iconType = GetType(SmartVueHvacModeIcon)
          sceneProperty.HvacSelection = GetRegisterValue(m_SceneValue, output)
        Case SmartVueSceneFunction.SelectOccupancyIconGroup
          iconType = GetType(SmartVueOccupancyIcon)
          sceneProperty.OccupancySelection = GetRegisterValue(m_SceneValue, output)
        Case SmartVueSceneFunction.SelectAlarmIconGroup
          iconType = GetType(SmartVueAlarmIcon)
          sceneProperty.AlarmSelection = GetRegisterValue(m_SceneValue, output)
        Case SmartVueSceneFunction.SelectEcoVueIconGroup
          iconType = GetType(SmartVueEcoVueIcon)
          sceneProperty.GreenSelection = GetRegisterValue(m_SceneValue, output)
        Case SmartVueSceneFunction.SelectLightIconGroup
          iconType = GetType(SmartVueLightIcon)
          sceneProperty.LightSelection = GetRegisterValue(m_SceneValue, output)
        Case SmartVueSceneFunction.SelectBlindIconGroup
          iconType = GetType(SmartVueBlindIcon)
          sceneProperty.BlindSelection = GetRegisterValue(m_SceneValue, output)
        Case SmartVueSceneFunction.SelectTemperatureIconGroup
          iconType = GetType(SmartVueTemperatureIcon)
          sceneProperty.TemperatureSelection = GetRegisterValue(m_SceneValue, output)
        Case SmartVueSceneFunction.SelectClockIconGroup
          iconType = GetType(SmartVueClockIcon)
          sceneProperty.ClockSelection = GetRegisterValue(m_SceneValue, output)
      End Select
      If TypeOf Me.m_SceneValue.Value Is SmartVueEnumRegister AndAlso CType(Me.m_SceneValue.Value, SmartVueEnumRegister).IsIconRegister Then
        Dim register As SmartVueEnumRegister = CType(Me.m_SceneValue.Value, SmartVueEnumRegister)
        If register.IconType Is GetType(SmartVueUnitIcon) Then
          Return (register.GetNumberOfSelectableIcons())
        ElseIf iconType.IsDefined(GetType(SmartVueSelectableIconAttribute), False) Then
          Return CType(iconType.GetCustomAttributes(GetType(SmartVueSelectableIconAttribute), False)(0), SmartVueSelectableIconAttribute).NumberOfSelectableIcons - register.Offset.Value
        End If
      End If
    End Function
    ''' <summary>
    ''' Validates the string compilation for a specific scene
    ''' </summary>
    ''' <param name="toResource"></param>
    ''' <param name="sceneProperty"></param>
    ''' <param name="output"></param>
    Private Sub CompileSceneString(ByVal toResource As ISmartVueSceneConfigurationResource, ByVal sceneProperty As ISmartVueSceneParameters, ByVal output As SmartVueCompilationOutput)
      ' The text has four sources. -1 is an error. 0 with text compiles a string, referenced by
      ' its 1-based position in output.Strings. 3, 5 and 6 read the DefaultRegisters(9) string as
      ' a register. Any other value passes through with its own register flag. A select of 0 with
      ' empty text sets nothing.
      If m_TextSectionData.Value.ValueSelect = -1 Then
        output.AddError("The register used for the field TextSection is invalid.", ErrorSeverity.Critical, Me)
      ElseIf m_TextSectionData.Value.ValueSelect = 0 AndAlso Not String.IsNullOrEmpty(m_Text.Value) Then
        Try
          Dim prop As ObjectProperty = output.CreateString(m_Text.Value, True, False)
          ' For SelectStringEnumeration the text goes to ValueSelection, because
          ' CompileSceneRegister later fills StringSelection with the scene value.
          If m_Function.Value = SmartVueSceneFunction.SelectStringEnumeration Then
            sceneProperty.ValueSelection = New SmartVueRegisterSelection(output.Strings.IndexOf(prop) + 1, False)
          Else
            sceneProperty.StringSelection = New SmartVueRegisterSelection(output.Strings.IndexOf(prop) + 1, False)
          End If
        Catch ex As Exception
          output.AddError(ex.Message, ErrorSeverity.Critical, Me)
        End Try
      ElseIf m_TextSectionData.Value.ValueSelect = 3 OrElse m_TextSectionData.Value.ValueSelect = 6 OrElse m_TextSectionData.Value.ValueSelect = 5 Then
        sceneProperty.StringSelection = New SmartVueRegisterSelection(m_SceneManager.DefaultRegisters(9).ValueSelect, True)
      Else
        sceneProperty.StringSelection = New SmartVueRegisterSelection(m_TextSectionData.Value.ValueSelect, m_TextSectionData.Value.UseRegister)
      End If
    End Sub

    Private Sub CompileSceneIcon(ByVal toResource As ISmartVueSceneConfigurationResource, ByVal sceneProperty As ISmartVueSceneParameters, ByVal output As SmartVueCompilationOutput)
      ' Every icon group compiles from its own field. An icon-group function then overwrites its
      ' one matching selection with the scene value.
      sceneProperty.GreenSelection = GetRegisterValue(m_EcoVue, output)
      sceneProperty.UnitSelection = GetRegisterValue(m_Unit, output)
      sceneProperty.OccupancySelection = GetRegisterValue(m_Occupancy, output)
      sceneProperty.FanSpeedSelection = GetRegisterValue(m_FanSpeed, output)
      sceneProperty.TemperatureSelection = GetRegisterValue(m_Temperature, output)
      sceneProperty.HvacSelection = GetRegisterValue(m_HvacMode, output)
      sceneProperty.AlarmSelection = GetRegisterValue(m_Alarm, output)
      sceneProperty.LightSelection = GetRegisterValue(m_Light, output)
      sceneProperty.BlindSelection = GetRegisterValue(m_Blind, output)
      sceneProperty.ClockSelection = GetRegisterValue(m_Clock, output)
    End Sub

    ''' <summary>
    ''' Sometimes values are compiled as register. Theses values will be offset by 1000.
    ''' If the unit or top left icon group are not custom registers, when a scene is showing both icon and value at the same time,
    ''' the icon offset from 1000 must be kept, however the scene offset must be set to 0 to display its value properly.
    ''' </summary>
    ''' <param name="registerValueField">
    ''' The scf field that holds the sceneValue to compile.
    ''' It should either be the compilation of a value or an icon selection.
    ''' </param>
    ''' <param name="output"></param>
    ''' <returns>The value to compile</returns>
    Private Function GetRegisterValue(ByVal registerValueField As GenericProperty(Of ISmartVueValueHolder), ByVal output As SmartVueCompilationOutput) As SmartVueRegisterSelection
      ' Encodes a value holder as a selection. -1 records an error and yields 0. A register yields
      ' its index ORed with &H80, so index 3 gives &H83. A literal at or above 1000 drops the
      ' offset, so 1005 gives 5 and the 1000 default gives 0. Smaller literals pass through
      ' unchanged.
      Dim value As Int32
      If registerValueField.Value.ValueSelect = -1 Then
        output.AddError(String.Format("The register used for the field {0} is invalid.", registerValueField.Name), ErrorSeverity.Critical, Me)
      ElseIf registerValueField.Value.UseRegister Then
        value = &H80 Or registerValueField.Value.ValueSelect
      ElseIf Not registerValueField.Value.UseRegister AndAlso registerValueField.Value.ValueSelect >= 1000 Then
        value = registerValueField.Value.ValueSelect - 1000
      Else
        value = registerValueField.Value.ValueSelect
      End If
      Return New SmartVueRegisterSelection(value, registerValueField.Value.UseRegister)
    End Function
    Private Function GetRegisterValue(ByVal scalarRegister As ScalarProperty, ByVal registerValueField As GenericProperty(Of ISmartVueValueHolder), ByVal output As SmartVueCompilationOutput) As SmartVueRegisterSelection
      Dim value As Int32
      If registerValueField.Value.ValueSelect = -1 Then
        output.AddError(String.Format("The register used for the field {0} is invalid.", registerValueField.Name), ErrorSeverity.Critical, Me)
      ElseIf registerValueField.Value.UseRegister Then
        value = &H80 Or registerValueField.Value.ValueSelect
      ElseIf registerValueField.Value.ValueSelect >= 1000 Then
        value = registerValueField.Value.ValueSelect - 1000
      Else
        value = registerValueField.Value.ValueSelect
      End If
      Return New SmartVueRegisterSelection(value, registerValueField.Value.UseRegister)
    End Function

    ''' <summary>
    ''' Set the enumeration and Icon registers for the current scene
    ''' </summary>
    ''' <param name="sceneProperty"></param>
    ''' <param name="selectableItems"></param>
    ''' <param name="output"></param>
    ''' <remarks></remarks>
    Private Sub CompileSceneValidityBitFieldRegister(ByVal sceneProperty As ISmartVueSceneParameters, ByVal selectableItems As UInt16, ByVal output As SmartVueCompilationOutput)
      ' Fills up/down with the mask of allowed items. A static filter uses the selected bits. A
      ' dynamic filter points up at FilterRegister with &H80 and zeroes down. With no filter, the
      ' first selectableItems items are allowed.
      If m_EnableEnumerationFilter.Value Then
        If m_IsStaticEnumerationFilter.Value Then
          'If there is more available items than the selectableItems
          If selectableItems > 0 Then
            ' With a known item count, any selected bit at position selectableItems or higher is
            ' an error; with 10 items, bits 10 to 14 must be clear. The first such bit stops the
            ' method and nothing is written.
            For i As Int32 = m_EnumerationFilterSelection.Value.Bits.Count - 1 To 0 Step -1
              If m_EnumerationFilterSelection.Value.Bits(i).Value AndAlso i >= selectableItems Then
                output.AddError(String.Format("The scene filter contains members that no longer exists in the enumeration.", m_FilterRegister.Name), ErrorSeverity.Critical, Me)
                Return
              End If
            Next i
          End If

          ' Little-endian GetBinaryData puts bits 0-7 in byte 0, the down field, and bits 8-14 in
          ' byte 1, the up field. Masking with &H7F means a static mask never carries &H80, which
          ' the dynamic branch sets with FilterRegister.
          Dim bytes() As Byte = m_EnumerationFilterSelection.Value.GetBinaryData(Endianness.Little)
          sceneProperty.UpButtonSceneIndex = bytes(1) And &H7F
          sceneProperty.DownButtonSceneIndex = bytes(0)
        Else
          If m_FilterRegister.Value.ValueSelect = -1 Then
            output.AddError(String.Format("The register used for the field {0} is invalid.", m_FilterRegister.Name), ErrorSeverity.Critical, Me)
          Else
            sceneProperty.UpButtonSceneIndex = &H80 Or m_FilterRegister.Value.ValueSelect
            sceneProperty.DownButtonSceneIndex = 0
          End If
        End If
      Else
        ' (1 << n) - 1 is split into bytes. For n = 10 the mask is &H3FF, so up is 3 and down is
        ' &HFF; for n = 0 both are 0. The high byte is limited to 7 bits, as in the static case.
        sceneProperty.UpButtonSceneIndex = ((1 << selectableItems) - 1 And &H7F00) >> 8 'Get the high byte
        sceneProperty.DownButtonSceneIndex = (1 << selectableItems) - 1 And &HFF 'Get the low byte
      End If
    End Sub

    ''' <summary>
    ''' Validates the different scene association limits.
    ''' </summary>
    ''' <param name="toResource"></param>
    ''' <param name="sceneProperty"></param>
    ''' <remarks></remarks>
    Public Sub CompileSceneChanges(ByVal toResource As ISmartVueSceneConfigurationResource, ByVal sceneProperty As ISmartVueSceneParameters)
      ' Next wraps from the last scene of this section, under the same parent, back to the first;
      ' every other scene uses &HF1. The section helpers below may change Next and fill the button
      ' fields.
      Dim firstScene As SmartVueScene = SceneManager.GetFirstSceneOfSection(m_Section, m_ParentScene)
      Dim lastScene As SmartVueScene = SceneManager.GetLastSceneOfSection(m_Section, m_ParentScene)

      If lastScene Is Me Then
        sceneProperty.NextSceneIndex = firstScene.Index
      Else
        sceneProperty.NextSceneIndex = &HF1
      End If

      ' Sections not listed here keep only the Next value set above.
      Select Case m_Section
        Case SmartVueSceneSection.MainRollingScenes
          CompileMainRollingSceneChanges(toResource, sceneProperty)

        Case SmartVueSceneSection.QuickEdit
          CompileQuickEditSceneChanges(toResource, sceneProperty)

        Case SmartVueSceneSection.MenuScenes, SmartVueSceneSection.AdvancedMenuScenes
          CompileMenuSceneChanges(toResource, sceneProperty)

      End Select
    End Sub

    ''' <summary>
    ''' With a quick-edit section, up and down both open its first scene. Without one, up on the
    ''' first scene wraps to the last, down on the last wraps to the first, and other scenes get
    ''' &amp;HEF and &amp;HF1. For rolling scenes 0, 1 and 2, scene 0 gets up 2, and scene 2 gets
    ''' down 0 and next 0.
    ''' </summary>
    Private Sub CompileMainRollingSceneChanges(ByVal toResource As ISmartVueSceneConfigurationResource, ByVal sceneProperty As ISmartVueSceneParameters)
      Dim quickEditScene As SmartVueScene = SceneManager.GetFirstSceneOfSection(SmartVueSceneSection.QuickEdit, Nothing)
      Dim menuScene As SmartVueScene = SceneManager.GetFirstSceneOfSection(SmartVueSceneSection.MenuScenes, Nothing)
      Dim advancedMenuScene As SmartVueScene = SceneManager.GetFirstSceneOfSection(SmartVueSceneSection.AdvancedMenuScenes, Nothing)
      Dim firstScene As SmartVueScene = SceneManager.GetFirstSceneOfSection(m_Section, m_ParentScene)
      Dim lastScene As SmartVueScene = SceneManager.GetLastSceneOfSection(m_Section, m_ParentScene)

      If Not quickEditScene Is Nothing Then
        sceneProperty.UpButtonSceneIndex = quickEditScene.Index
        sceneProperty.DownButtonSceneIndex = quickEditScene.Index
      Else
        If firstScene Is Me Then
          sceneProperty.UpButtonSceneIndex = lastScene.Index
        Else
          sceneProperty.UpButtonSceneIndex = &HEF
        End If

        If lastScene Is Me Then
          sceneProperty.DownButtonSceneIndex = firstScene.Index
        Else
          sceneProperty.DownButtonSceneIndex = &HF1
        End If
      End If

      ' Menu opens the first menu scene, and a long press opens the first advanced menu scene.
      ' &HFF is written when that section is empty.
      If Not menuScene Is Nothing Then
        sceneProperty.MenuButtonSceneIndex = menuScene.Index
      Else
        sceneProperty.MenuButtonSceneIndex = &HFF
      End If

      If Not advancedMenuScene Is Nothing Then
        sceneProperty.MenuButtonHoldSceneIndex = advancedMenuScene.Index
      Else
        sceneProperty.MenuButtonHoldSceneIndex = &HFF
      End If

      ' Timeout follows the same rule as Next: the last scene returns to the first and the others
      ' use &HF1.
      If lastScene Is Me Then
        sceneProperty.TimeOutSceneIndex = firstScene.Index
      Else
        sceneProperty.TimeOutSceneIndex = &HF1
      End If
    End Sub

    ''' <summary>
    ''' Quick-edit scenes return to the first main rolling scene on timeout and on either menu
    ''' press, and the last one's Next goes there too. Without rolling scenes, all four fields get
    ''' &amp;HFF, Next included.
    ''' </summary>
    Private Sub CompileQuickEditSceneChanges(ByVal toResource As ISmartVueSceneConfigurationResource, ByVal sceneProperty As ISmartVueSceneParameters)
      Dim firstScene As SmartVueScene = SceneManager.GetFirstSceneOfSection(m_Section, m_ParentScene)
      Dim lastScene As SmartVueScene = SceneManager.GetLastSceneOfSection(m_Section, m_ParentScene)
      Dim rolling As SmartVueScene = SceneManager.GetFirstSceneOfSection(SmartVueSceneSection.MainRollingScenes, Nothing)

      ' Editing scenes leave up and down to later compile steps; other quick-edit scenes get &HFF.
      If Not SmartVueSceneManager.IsEditingScene(Me) Then
        sceneProperty.UpButtonSceneIndex = &HFF
        sceneProperty.DownButtonSceneIndex = &HFF
      End If

      If Not rolling Is Nothing Then
        sceneProperty.TimeOutSceneIndex = rolling.Index
        sceneProperty.MenuButtonSceneIndex = rolling.Index
        sceneProperty.MenuButtonHoldSceneIndex = rolling.Index

        If lastScene Is Me Then
          sceneProperty.NextSceneIndex = rolling.Index
        End If
      Else
        sceneProperty.TimeOutSceneIndex = &HFF
        sceneProperty.MenuButtonSceneIndex = &HFF
        sceneProperty.MenuButtonHoldSceneIndex = &HFF
        sceneProperty.NextSceneIndex = &HFF
      End If
    End Sub

    ''' <summary>
    ''' During Compile this scene always has a parent, so m_ParentScene is never Nothing in this
    ''' method when called from there.
    ''' </summary>
    Private Sub CompileMenuSceneChanges(ByVal toResource As ISmartVueSceneConfigurationResource, ByVal sceneProperty As ISmartVueSceneParameters)
      Dim firstScene As SmartVueScene = SceneManager.GetFirstSceneOfSection(m_Section, m_ParentScene)
      Dim lastScene As SmartVueScene = SceneManager.GetLastSceneOfSection(m_Section, m_ParentScene)
      Dim rolling As SmartVueScene = SceneManager.GetFirstSceneOfSection(SmartVueSceneSection.MainRollingScenes, Nothing)

      ' Handles an editing scene that is alone in its section. Menu goes to the first rolling
      ' scene when the parent is top-level, and to the parent when nested (to itself for
      ' WirelessCommissioning). It gets &HFF when the parent is top-level and no rolling scene
      ' exists.
      If lastScene Is Me AndAlso firstScene Is Me AndAlso SmartVueSceneManager.IsEditingScene(Me) Then
        If m_ParentScene.ParentScene Is Nothing AndAlso rolling IsNot Nothing Then
          sceneProperty.MenuButtonSceneIndex = rolling.Index
        ElseIf m_ParentScene.ParentScene IsNot Nothing Then
          If SceneType = SmartVueSceneType.WirelessCommissioning Then
            sceneProperty.MenuButtonSceneIndex = Index
          Else
            sceneProperty.MenuButtonSceneIndex = m_ParentScene.Index
          End If
        Else
          sceneProperty.MenuButtonSceneIndex = &HFF
        End If
      ElseIf lastScene Is Me Then
        ' The last scene's Menu wraps to the first scene. If the first scene is a password scene,
        ' it wraps to the one after it, so a first scene at 4 with PasswordValidation gives 5.
        sceneProperty.MenuButtonSceneIndex = IIf(firstScene.SceneFunction.Value = SmartVueSceneFunction.PasswordValidation, firstScene.Index + 1, firstScene.Index)
      Else
        sceneProperty.MenuButtonSceneIndex = &HF1
      End If

      ' Sub-menus with children open their first child on up or down, and exit scenes go back to
      ' the parent. Other non-editing scenes get &HFF; editing scenes keep their values for later
      ' steps.
      If (m_SceneType = SmartVueSceneType.SubMenu OrElse m_SceneType = SmartVueSceneType.ReadOnlySubMenu) AndAlso ChildrenScenes.Count > 0 Then
        sceneProperty.UpButtonSceneIndex = ChildrenScenes(0).Index
        sceneProperty.DownButtonSceneIndex = ChildrenScenes(0).Index
      ElseIf m_SceneType = SmartVueSceneType.ExitScene Then
        sceneProperty.UpButtonSceneIndex = m_ParentScene.Index
        sceneProperty.DownButtonSceneIndex = m_ParentScene.Index
      ElseIf Not SmartVueSceneManager.IsEditingScene(Me) Then
        sceneProperty.UpButtonSceneIndex = &HFF
        sceneProperty.DownButtonSceneIndex = &HFF
      End If

      ' Timeout returns to the first rolling scene when there is one.
      If Not rolling Is Nothing Then
        sceneProperty.TimeOutSceneIndex = rolling.Index
      Else
        sceneProperty.TimeOutSceneIndex = &HFF
      End If

      ' A long press returns to the parent scene; the other branches apply only when no parent is
      ' set.
      If Not m_ParentScene Is Nothing Then
        sceneProperty.MenuButtonHoldSceneIndex = m_ParentScene.Index
      ElseIf Not rolling Is Nothing Then
        sceneProperty.MenuButtonHoldSceneIndex = rolling.Index
      Else
        sceneProperty.MenuButtonHoldSceneIndex = &HFF
      End If
    End Sub


    ''' <summary>
    ''' Returns False only for a display or edit scene that shows a visible, valid
    ''' SmartVueValueRegister with a literal unit icon of 1000 or more that does not suit the
    ''' register's unit. Every other combination passes. selectedRegisterUnit is written only when
    ''' the unit comparison is reached.
    ''' </summary>
    Private Function IsSceneIconCompatibleWithRegisterIcon(ByRef selectedRegisterUnit As SmartVueUnit) As Boolean
      If m_Function.Value <> SmartVueSceneFunction.NormalDisplay AndAlso
         m_Function.Value <> SmartVueSceneFunction.EditWithUpAndDown AndAlso
         m_Function.Value <> SmartVueSceneFunction.DisplayEditWithUpAndDown Then
        Return True
      End If

      ' Literal scene values, registers hidden from the user and invalid registers are not
      ' checked. OrElse stops before the cast when the value is not a register.
      If Not m_SceneValue.Value.UseRegister OrElse Not CType(m_SceneValue.Value, SmartVueRegister).IsVisibleToUser OrElse m_SceneValue.Value.ValueSelect = -1 Then
        Return True
      End If

      ' A register unit icon, or a literal below 1000, is not checked.
      If m_Unit.Value.UseRegister OrElse m_Unit.Value.ValueSelect < 1000 Then
        Return True
      End If

      If Not TypeOf m_SceneValue.Value Is SmartVueValueRegister Then
        Return True
      End If

      ' Percent accepts icons &H3F3 (1011) or &H402 (1026). PercentRelativeHumidity accepts &H3F4
      ' (1012) or &H403 (1027). PartsMillion accepts &H3F2 (1010) or &H401 (1025). Other units
      ' have no restriction.
      Dim registerUnit As SmartVueUnit = CType(m_SceneValue.Value, SmartVueValueRegister).Unit.Value
      selectedRegisterUnit = registerUnit
      'Get the restriction of the scene icon group and the register unit to validate
      If (registerUnit = SmartVueUnit.Percent AndAlso m_Unit.Value.ValueSelect <> &H3F3 AndAlso m_Unit.Value.ValueSelect <> &H402) OrElse
         (registerUnit = SmartVueUnit.PercentRelativeHumidity AndAlso m_Unit.Value.ValueSelect <> &H3F4 AndAlso m_Unit.Value.ValueSelect <> &H403) OrElse
         (registerUnit = SmartVueUnit.PartsMillion AndAlso m_Unit.Value.ValueSelect <> &H3F2 AndAlso m_Unit.Value.ValueSelect <> &H401) Then
        Return False
      End If

      Return True
    End Function


#End Region

    '------------------------------------------------------
#Region "Public Scene Functions"

    Public Property Name As GenericProperty(Of String) Implements ISmartVueEntity.Name
      Get
        Return m_Name
      End Get
      Set(value As GenericProperty(Of String))
        m_Name = value
      End Set
    End Property

    ''' <summary>
    ''' Removing through the parent's collection raises its Removed event, which clears this scene's
    ''' parent and manager. A scene without a parent is left as it is.
    ''' </summary>
    Public Sub Remove() Implements ISmartVueEntity.Remove
      If Not ParentScene Is Nothing Then
        ParentScene.ChildrenScenes.Remove(Me)
      End If
    End Sub

    Public Function NameAlreadyExist(ByVal name As String) As Boolean Implements ISmartVueEntity.NameAlreadyExist
      Return False
    End Function

    ''' <summary>
    ''' A newly inserted child gets this scene as its parent. If this scene already has a manager,
    ''' the child's subtree receives it and the manager is notified; otherwise the manager arrives
    ''' later through SetSceneManager.
    ''' </summary>
    Private Sub ChildScenes_Inserted(ByVal sender As Object, ByVal e As PowerListEventArgs(Of SmartVueScene)) Handles m_ChildrenScenes.Inserted
      e.Element.SetParentScene(Me)
      If Not m_SceneManager Is Nothing Then
        e.Element.SetSceneManager(m_SceneManager)
        m_SceneManager.NotifySceneAdded(e.Element)
      End If
    End Sub

    ''' <summary>
    ''' The manager is notified while the removed scene still holds its parent and manager; both
    ''' links are cleared only afterwards.
    ''' </summary>
    Private Sub ChildScenes_Removed(ByVal sender As Object, ByVal e As PowerListEventArgs(Of SmartVueScene)) Handles m_ChildrenScenes.Removed
      If Not m_SceneManager Is Nothing Then
        m_SceneManager.NotifySceneRemoved(e.Element)
      End If
      e.Element.SetParentScene(Nothing)
      e.Element.SetSceneManager(Nothing)
    End Sub

    ''' <summary>
    ''' When the scene value changes to a register whose unit conflicts with the unit icon, the icon
    ''' becomes a literal the check accepts. Those literals are 1011 for Percent, 1012 for
    ''' PercentRelativeHumidity and 1010 for PartsMillion, already at 1000 or more, so no offset is
    ''' added.
    ''' </summary>
    Private Sub OnSceneValueChanged(ByVal sender As Object, ByVal e As PropertyValueChangedEventArgs) Handles m_SceneValue.ValueChanged
      Dim selectedRegisterUnit As SmartVueUnit
      If Not IsSceneIconCompatibleWithRegisterIcon(selectedRegisterUnit) Then
        If selectedRegisterUnit = SmartVueUnit.Percent Then
          m_Unit.Value = New SmartVueValueHolder(1011)
        ElseIf selectedRegisterUnit = SmartVueUnit.PercentRelativeHumidity Then
          m_Unit.Value = New SmartVueValueHolder(1012)
        ElseIf selectedRegisterUnit = SmartVueUnit.PartsMillion Then
          m_Unit.Value = New SmartVueValueHolder(1010)
        End If
      End If
    End Sub

    ''' <summary>
    ''' Writes through an XmlTextWriter into a StringWriter. The inner Using disposes the XML writer
    ''' first, so its output is flushed before the string is read.
    ''' </summary>
    Public Function SaveToXml() As String
      Using stream As New StringWriter
        Using writer As New XmlTextWriter(stream)
          Me.WriteXml(writer)
        End Using
        Return stream.ToString
      End Using
    End Function

    ''' <summary>
    ''' A scene with a parent becomes a Scene element whose attributes mirror what the constructor
    ''' reads, followed by a Scenes element holding its children. The root writes no element of its
    ''' own, only its children in order.
    ''' </summary>
    Public Overridable Sub WriteXml(ByVal writer As XmlWriter)
      If Not Me.ParentScene Is Nothing Then
        writer.WriteStartElement("Scene")
        writer.WriteAttributeString("name", m_Name.Value)
        writer.WriteAttributeString("text", m_Text.Value)
        writer.WriteAttributeString("type", m_SceneType)
        writer.WriteAttributeString("function", m_Function.Value)
        writer.WriteAttributeString("textLimits", m_TextLimits.Value)
        writer.WriteAttributeString("textFilter", m_TextFilter.Value)

        WriteValueHolder("value", m_SceneValue.Value, writer)
        WriteValueHolder("editedValue", m_EditedSceneValue.Value, writer)

        ' The condition is stored by index, so it reads back correctly only against a manager
        ' whose Conditions list has the same order.
        writer.WriteAttributeString("condition", ConditionValue.Value.Index)
        writer.WriteAttributeString("dateTimeFormat", m_DateTimeFormat.Value)
        writer.WriteAttributeString("precision", m_Precision.Value)
        writer.WriteAttributeString("increment", m_Increment.Value)
        writer.WriteAttributeString("timeout", m_TimeOut.Value)
        writer.WriteAttributeString("section", m_Section)
        writer.WriteAttributeString("lowLimitValue", m_LowLimitValue.Value)
        writer.WriteAttributeString("highLimitValue", m_HighLimitValue.Value)
        writer.WriteAttributeString("enumerationFilterSelection", m_EnumerationFilterSelection.Value.GetSerializedValue)

        WriteValueHolder("lowLimitRegister", m_LowLimitRegister.Value, writer)
        WriteValueHolder("highLimitRegister", m_HighLimitRegister.Value, writer)
        WriteValueHolder("filterRegister", m_FilterRegister.Value, writer)

        ' Flags are written as "1" or "0", the form the constructor reads.
        writer.WriteAttributeString("blinkString", IIf(m_BlinkString.Value = True, "1", "0"))
        writer.WriteAttributeString("blinkValue", IIf(m_BlinkValue.Value = True, "1", "0"))
        writer.WriteAttributeString("reverseCondition", IIf(m_ReverseCondition.Value = True, "1", "0"))
        writer.WriteAttributeString("editRealTime", IIf(m_EditRealTime.Value = True, "1", "0"))
        writer.WriteAttributeString("allowNullValue", IIf(m_AllowNullValue.Value = True, "1", "0"))
        writer.WriteAttributeString("enableLowLimit", IIf(m_EnableLowLimit.Value = True, "1", "0"))
        writer.WriteAttributeString("enableHighLimit", IIf(m_EnableHighLimit.Value = True, "1", "0"))
        writer.WriteAttributeString("isLowLimitTypeStatic", IIf(m_IsLowLimitTypeStatic.Value = True, "1", "0"))
        writer.WriteAttributeString("isHighLimitTypeStatic", IIf(m_IsHighLimitTypeStatic.Value = True, "1", "0"))
        writer.WriteAttributeString("enableEnumerationFilter", IIf(m_EnableEnumerationFilter.Value = True, "1", "0"))
        writer.WriteAttributeString("isStaticEnumerationFilter", IIf(m_IsStaticEnumerationFilter.Value = True, "1", "0"))
        writer.WriteAttributeString("password", m_Password.Value)

        writer.WriteAttributeString("changeRegisterValue", m_ChangeRegisterValue.Value)

        WriteValueHolder("ecoVue", m_EcoVue.Value, writer)
        WriteValueHolder("unit", m_Unit.Value, writer)
        WriteValueHolder("occupancy", m_Occupancy.Value, writer)
        WriteValueHolder("fanSpeed", m_FanSpeed.Value, writer)
        WriteValueHolder("temperature", m_Temperature.Value, writer)
        WriteValueHolder("hvacMode", m_HvacMode.Value, writer)
        WriteValueHolder("alarm", m_Alarm.Value, writer)
        WriteValueHolder("light", m_Light.Value, writer)
        WriteValueHolder("blind", m_Blind.Value, writer)
        WriteValueHolder("clock", m_Clock.Value, writer)

        WriteValueHolder("textSectionData", m_TextSectionData.Value, writer)

        ' The constructor's "Scenes/Scene" query reads this element back, and it is written even
        ' when there are no children.
        writer.WriteStartElement("Scenes")
        For Each s As SmartVueScene In Me.ChildrenScenes
          s.WriteXml(writer)
        Next s
        writer.WriteEndElement()
        writer.WriteEndElement()
      Else
        For Each s As SmartVueScene In Me.ChildrenScenes
          s.WriteXml(writer)
        Next s
      End If

    End Sub

    ''' <summary>
    ''' Writes a value holder in the form ReadSmartValueVueHolder parses. Registers become
    ''' "R&lt;section&gt;:&lt;index&gt;" using GetIndex(False); literals become "V" plus the value,
    ''' as in "V1005". A holder of Nothing is written as "V-1".
    ''' </summary>
    Private Sub WriteValueHolder(ByVal name As String, ByVal holder As ISmartVueValueHolder, ByVal writer As XmlWriter)
      If holder Is Nothing Then holder = New SmartVueValueHolder(-1)
      If holder.UseRegister Then
        writer.WriteAttributeString(name, "R" & CType(holder, SmartVueRegister).Section & ":" & CType(holder, SmartVueRegister).GetIndex(False))
      Else
        writer.WriteAttributeString(name, "V" & holder.ValueSelect)
      End If
    End Sub

    ''' <summary>
    ''' Rebuilds the TextLimits summary from the limit settings. Both limits give "Between a and b",
    ''' one limit gives "&gt;= a" or "&lt;= b", and none gives "No Limits". Static limits show their
    ''' number and register limits the register name, so a static low of 5 and a high register named
    ''' X give "Between 5 and X". A static low limit also resets LowLimitRegister to the literal 0.
    ''' </summary>
    Public Sub UpdateTextLimitsValue()
      Dim lowLimit As String
      Dim highLimit As String

      If EnableLowLimit.Value AndAlso EnableHighLimit.Value Then
        If IsLowLimitTypeStatic.Value Then
          lowLimit = LowLimitValue.Value
          LowLimitRegister.Value = New SmartVueValueHolder(0)
        Else
          lowLimit = CType(LowLimitRegister.Value, SmartVueRegister).Name.Value
        End If

        If IsHighLimitTypeStatic.Value Then
          highLimit = HighLimitValue.Value
        Else
          highLimit = CType(HighLimitRegister.Value, SmartVueRegister).Name.Value
        End If

        TextLimits.Value = String.Format(ValueLimitsConfigured, lowLimit, highLimit)

      ElseIf EnableLowLimit.Value Then
        If IsLowLimitTypeStatic.Value Then
          lowLimit = LowLimitValue.Value
          LowLimitRegister.Value = New SmartVueValueHolder(0)
        Else
          lowLimit = CType(LowLimitRegister.Value, SmartVueRegister).Name.Value
        End If
        TextLimits.Value = String.Format(LowLimitValueConfigured, lowLimit)
      ElseIf EnableHighLimit.Value Then
        If IsHighLimitTypeStatic.Value Then
          highLimit = HighLimitValue.Value
        Else
          highLimit = CType(HighLimitRegister.Value, SmartVueRegister).Name.Value
        End If
        TextLimits.Value = String.Format(HighLimitValueConfigured, highLimit)
      Else
        TextLimits.Value = NoValueLimits
      End If

    End Sub

#End Region

    ''' <summary>
    ''' True only for a SmartVueDateTimeFormat value that is not a defined member, such as a number
    ''' cast to the enum that has no matching name.
    ''' </summary>
    Private Function CanConvertDateTimeFormat(ByVal prop As ObjectProperty, ByVal value As Object, targettype As Type) As Boolean
      Return TypeOf value Is SmartVueDateTimeFormat AndAlso Not System.Enum.IsDefined(GetType(SmartVueDateTimeFormat), value)
    End Function


    ''' <summary>
    ''' Replaces such an undefined format with Date and returns every other value unchanged.
    ''' </summary>
    Private Function ConvertDateTimeFormat(ByVal prop As ObjectProperty, ByVal value As Object, targettype As Type) As Object
      If CanConvertDateTimeFormat(prop, value, targettype) Then
        Return SmartVueDateTimeFormat.Date
      Else
        Return value
      End If
    End Function

  End Class

End Namespace
