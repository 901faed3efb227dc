' Extends SmartSenseGroup with a sunblind mode and four numeric value holders: translation,
' translation feedback, rotation and rotation feedback. All are registered by name in
' InitializeProperties and read back through typed getters that look them up in Properties by the
' same string. The mode decides what the group can do. Shared helpers map a mode to translation or
' rotation support and to a rotation angle range, and instance overloads apply them to the current
' SunblindMode value. The selectable modes come from OnGetSunblindMode, which the SunblindMode
' attribute names as its enum provider.
Imports System.ComponentModel
Imports System.Runtime.Serialization
Imports Braretix.Gpl.Model.Configuration.IP.SmartSense
Imports Braretix.Shared.ObjectWrite.Xml
Imports Braretix.Shared.Properties
Imports Braretix.Shared.Tools

Namespace Configuration.IP.SmartSense

  ''' <summary>
  ''' The attributes write this group as a SunblindGroup element through
  ''' SmartSenseSunblindGroupXmlWriter.
  ''' </summary>
  <Serializable(), XmlElementName("SunblindGroup"), DisplayName(""), ObjectXmlWriter(GetType(SmartSenseSunblindGroupXmlWriter))>
  Public Class SmartSenseSunblindGroup
    Inherits SmartSenseGroup

#Region "Name"

    ''' <summary>
    ''' Overridden only to attach these attributes, such as the 14-character limit; the value itself
    ''' is the base group's Name.
    ''' </summary>
    <Category("Group"), DisplayName(""), AllowEmptyString(False, True), MaxLength(14)>
    Public Overrides ReadOnly Property Name As GenericProperty(Of String)
      Get
        Return MyBase.Name
      End Get
    End Property

#End Region

#Region "Sunblind Mode"

    ''' <summary>
    ''' A new group starts in Translation mode, and the choices offered come from OnGetSunblindMode.
    ''' </summary>
    <Category("Group"), DisplayName("Mode"), DefaultValue(SmartSenseSunblindMode.Translation), CustomEnumProvider("OnGetSunblindMode", False, True), Operational(True)>
    Public ReadOnly Property SunblindMode As GenericProperty(Of SmartSenseSunblindMode)
      Get
        ' The key and the type argument must match the registration in InitializeProperties, or
        ' the DirectCast fails.
        Return DirectCast(Properties("SunblindMode"), GenericProperty(Of SmartSenseSunblindMode))
      End Get
    End Property

#End Region

#Region "Translation"

    ''' <summary>
    ''' Browsable(False) hides this holder from the property browser.
    ''' </summary>
    <Category("Group"), DisplayName("Translation"), MergeInParent(True), Browsable(False)>
    Public ReadOnly Property SunblindTranslationValue As GenericProperty(Of SmartSenseEntityValueHolder)
      Get
        Return DirectCast(Properties("SunblindTranslationValue"), GenericProperty(Of SmartSenseEntityValueHolder))
      End Get
    End Property

#End Region

#Region "Translation Feedback"

    <Category("Group"), DisplayName("Translation feedback"), MergeInParent(True), Browsable(False)>
    Public ReadOnly Property SunblindTranslationFeedbackValue As GenericProperty(Of SmartSenseEntityValueHolder)
      Get
        Return DirectCast(Properties("SunblindTranslationFeedbackValue"), GenericProperty(Of SmartSenseEntityValueHolder))
      End Get
    End Property

#End Region

#Region "Rotation"

    <Category("Group"), DisplayName("Rotation"), MergeInParent(True), Browsable(False)>
    Public ReadOnly Property SunblindRotationValue As GenericProperty(Of SmartSenseEntityValueHolder)
      Get
        Return DirectCast(Properties("SunblindRotationValue"), GenericProperty(Of SmartSenseEntityValueHolder))
      End Get
    End Property

#End Region


    Public Sub New()
      MyBase.New()
    End Sub

    Public Sub New(groupId As Integer)
      MyBase.New(groupId)
    End Sub

    Public Sub New(groupId As Integer, name As String)
      MyBase.New(groupId, name)
    End Sub

    Protected Sub New(info As SerializationInfo, context As StreamingContext)
      MyBase.New(info, context)
    End Sub

#Region "Rotation Feedback"

    <Category("Group"), DisplayName("Rotation feedback"), MergeInParent(True), Browsable(False)>
    Public ReadOnly Property SunblindRotationFeedbackValue As GenericProperty(Of SmartSenseEntityValueHolder)
      Get
        Return DirectCast(Properties("SunblindRotationFeedbackValue"), GenericProperty(Of SmartSenseEntityValueHolder))
      End Get
    End Property

#End Region


    ''' <summary>
    ''' The base properties are set up first. Each AddProperty must run before the accessors below,
    ''' because those accessors find their holders by name in Properties.
    ''' </summary>
    Protected Overrides Sub InitializeProperties()
      MyBase.InitializeProperties()

      AddProperty(New GenericProperty(Of SmartSenseSunblindMode)(Me, "SunblindMode"))
      AddProperty(New GenericProperty(Of SmartSenseEntityValueHolder)(Me, "SunblindTranslationValue", New SmartSenseEntityValueHolder("Sunblind Translation", SmartSenseValueType.Numeric, SmartSenseCategory.Sunblind, False, "SunblindTranslationValueTemplate")))
      AddProperty(New GenericProperty(Of SmartSenseEntityValueHolder)(Me, "SunblindTranslationFeedbackValue", New SmartSenseEntityValueHolder("Sunblind Translation Feedback", SmartSenseValueType.Numeric, SmartSenseCategory.Sunblind, False, "SunblindTranslationFeedbackValueTemplate")))
      AddProperty(New GenericProperty(Of SmartSenseEntityValueHolder)(Me, "SunblindRotationValue", New SmartSenseEntityValueHolder("Sunblind Rotation", SmartSenseValueType.Numeric, SmartSenseCategory.Sunblind, False, "SunblindRotationValueTemplate")))
      AddProperty(New GenericProperty(Of SmartSenseEntityValueHolder)(Me, "SunblindRotationFeedbackValue", New SmartSenseEntityValueHolder("Sunblind Rotation Feedback", SmartSenseValueType.Numeric, SmartSenseCategory.Sunblind, False, "SunblindRotationFeedbackValueTemplate")))

      ' Reference management is switched off on every one of the four new value holders.
      SunblindTranslationValue.Value.ReferenceManagementEnabledProperty.Value = False
      SunblindTranslationFeedbackValue.Value.ReferenceManagementEnabledProperty.Value = False
      SunblindRotationValue.Value.ReferenceManagementEnabledProperty.Value = False
      SunblindRotationFeedbackValue.Value.ReferenceManagementEnabledProperty.Value = False

      ' Called only after all properties and their initial values are in place.
      Save()
    End Sub

    Public Function SupportSunblindTranslation() As Boolean
      ' With no mode property, the group reports no translation support.
      If SunblindMode Is Nothing Then
        Return False
      End If

      Return SupportSunblindTranslation(SunblindMode.Value)
    End Function

    Public Shared Function SupportSunblindTranslation(mode As SmartSenseSunblindMode) As Boolean
      ' True for all three modes offered by OnGetSunblindMode; for example, TranslationRotation180
      ' gives True.
      Return (mode = SmartSenseSunblindMode.Translation) OrElse (mode = SmartSenseSunblindMode.TranslationRotation90) OrElse (mode = SmartSenseSunblindMode.TranslationRotation180)
    End Function

    Public Function SupportSunblindRotation() As Boolean
      ' With no mode property, the group reports no rotation support.
      If SunblindMode Is Nothing Then
        Return False
      End If

      Return SupportSunblindRotation(SunblindMode.Value)
    End Function

    Public Shared Function SupportSunblindRotation(mode As SmartSenseSunblindMode) As Boolean
      ' Only the two rotation modes qualify, so Translation gives False.
      Return (mode = SmartSenseSunblindMode.TranslationRotation90) OrElse (mode = SmartSenseSunblindMode.TranslationRotation180)
    End Function

    Public Function GetSunblindRotationMinimumAngle() As Double
      If SunblindMode Is Nothing Then
        ' With no mode property, the group falls back to Translation mode, which yields -90
        ' through Case Else.
        Return GetSunblindRotationMinimumAngle(SmartSenseSunblindMode.Translation)
      Else
        Return GetSunblindRotationMinimumAngle(SunblindMode.Value)
      End If
    End Function

    Public Shared Function GetSunblindRotationMinimumAngle(mode As SmartSenseSunblindMode) As Double
      ' TranslationRotation90 gives a 0 to 90 range, a 90-degree span. Every other mode, including
      ' TranslationRotation180, gives -90 to 90, a 180-degree span.
      Select Case mode
        Case SmartSenseSunblindMode.TranslationRotation90
          Return 0
        Case Else
          Return -90
      End Select
    End Function

    Public Function GetSunblindRotationMaximumAngle() As Double
      If SunblindMode Is Nothing Then
        ' With no mode property, the group falls back to Translation, as the minimum does.
        Return GetSunblindRotationMaximumAngle(SmartSenseSunblindMode.Translation)
      Else
        Return GetSunblindRotationMaximumAngle(SunblindMode.Value)
      End If
    End Function

    ''' <summary>
    ''' Every mode gets the same maximum of 90, so the minimum alone sets the span.
    ''' </summary>
    Public Shared Function GetSunblindRotationMaximumAngle(mode As SmartSenseSunblindMode) As Double
      Return 90
    End Function

#Region "Properties Provider"

    ''' <summary>
    ''' Referenced by the string in SunblindMode's CustomEnumProvider attribute, so renaming this
    ''' method breaks that link. It lists the three modes in order, each labelled with its enum
    ''' member description.
    ''' </summary>
    Private Function OnGetSunblindMode() As List(Of PropertyEnumMember)
      Return New List(Of PropertyEnumMember) From {
        New PropertyEnumMember(SmartSenseSunblindMode.Translation, EnumTools.GetEnumMemberDescription(GetType(SmartSenseSunblindMode), SmartSenseSunblindMode.Translation)),
        New PropertyEnumMember(SmartSenseSunblindMode.TranslationRotation90, EnumTools.GetEnumMemberDescription(GetType(SmartSenseSunblindMode), SmartSenseSunblindMode.TranslationRotation90)),
        New PropertyEnumMember(SmartSenseSunblindMode.TranslationRotation180, EnumTools.GetEnumMemberDescription(GetType(SmartSenseSunblindMode), SmartSenseSunblindMode.TranslationRotation180))}
    End Function

#End Region

  End Class

End Namespace
