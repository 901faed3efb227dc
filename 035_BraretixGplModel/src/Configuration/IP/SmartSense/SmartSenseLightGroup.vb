' Defines a SmartSense group for a light, with an editable name, a mode and two linked numeric
' light values, one for the light and one for its feedback. Each property getter fetches a typed
' entry from the inherited Properties collection by its string key, and those entries are created
' in InitializeProperties. The mode's selectable choices come from OnGetLightMode, which the mode
' property's attribute names as its enum provider.
#Region "Imports statements"

Imports System.ComponentModel
Imports System.Runtime.Serialization
Imports System.Xml.Serialization
Imports Braretix.Gpl.Model.Configuration.Group
Imports Braretix.Shared.ObjectWrite.Xml
Imports Braretix.Shared.Properties
Imports Braretix.Shared.Tools

#End Region

Namespace Configuration.IP.SmartSense

#Region "SmartSenseLightGroup Class"

    <Serializable()>
    <XmlElementName("LightGroup")>
    <DisplayName("")> _
    <ObjectXmlWriter(GetType(SmartSenseLightGroupXmlWriter))> _
    Public Class SmartSenseLightGroup
        Inherits SmartSenseGroup

#Region "Fields"

#End Region

#Region "Group Properties"

        ''' <summary>
        ''' Group name
        ''' </summary>
        <Category("Group")>
        <DisplayName("")>
        <AllowEmptyString(False, True)>
        <MaxLength(14)>
        Public Overrides ReadOnly Property Name As GenericProperty(Of String)
            Get
                ' The override exists only to attach the attributes above, such as the
                ' 14-character limit; the base property is returned unchanged.
                Return MyBase.Name
            End Get
        End Property

        ''' <summary>
        ''' Defines the mode of the light
        ''' </summary>
        <Category("Group")>
        <DisplayName("Mode")>
        <DefaultValue(SmartSenseLightMode.Dimming)>
        <CustomEnumProvider("OnGetLightMode", False, True)>
        <Operational(False, PropertyOperationState.Offline)>
        Public ReadOnly Property LightMode As GenericProperty(Of SmartSenseLightMode)
            Get
                ' The key must match the one registered in InitializeProperties, and CType fails
                ' at runtime if that entry holds a different generic type.
                Return CType(Properties("LightMode"), GenericProperty(Of SmartSenseLightMode))
            End Get
        End Property

        ''' <summary>
        ''' Defines the linked light to Value
        ''' </summary>
        <Category("Group")>
        <DisplayName("Light")>
        <MergeInParent(True)>
        <Browsable(False)>
        Public ReadOnly Property LightValue As GenericProperty(Of SmartSenseEntityValueHolder)
            Get
                ' The key "LightValue" must match its registration in InitializeProperties.
                Return CType(Properties("LightValue"), GenericProperty(Of SmartSenseEntityValueHolder))
            End Get
        End Property

        ''' <summary>
        ''' Defines the linked light feedback value
        ''' </summary>
        <Category("Group")>
        <DisplayName("Light feedback")>
        <MergeInParent(True)>
        <Browsable(False)>
        Public ReadOnly Property LightFeedbackValue As GenericProperty(Of SmartSenseEntityValueHolder)
            Get
                ' The key "LightFeedbackValue" must match its registration in
                ' InitializeProperties.
                Return CType(Properties("LightFeedbackValue"), GenericProperty(Of SmartSenseEntityValueHolder))
            End Get
        End Property

#End Region

#Region "Constructors"

        Public Sub New()
        End Sub

        Public Sub New(ByVal groupId As Integer)
            MyBase.New(groupId)
        End Sub

        Public Sub New(ByVal groupId As Integer, ByVal name As String)
            MyBase.New(groupId, name)
        End Sub

        ''' <summary>
        ''' This is the deserialization constructor, and it restores state only through the base
        ''' class.
        ''' </summary>
        Protected Sub New(ByVal info As SerializationInfo, ByVal context As StreamingContext)
            MyBase.New(info, context)
        End Sub


#End Region

#Region "Group Methods"

        ''' <summary>
        ''' Initialize all the metadatas properties (included in the schema)
        ''' </summary>
        Protected Overrides Sub InitializeProperties()
            MyBase.InitializeProperties()

            ' This entry gets no explicit initial value here; the DefaultValue attribute on
            ' LightMode declares Dimming.
            AddProperty(New GenericProperty(Of SmartSenseLightMode)(Me, "LightMode"))
            ' Both holders are numeric and in the Light category; they differ only in display name
            ' and template name.
            AddProperty(New GenericProperty(Of SmartSenseEntityValueHolder)(Me, "LightValue", New SmartSenseEntityValueHolder("Light", SmartSenseValueType.Numeric, SmartSenseCategory.Light, False, "LightValueTemplate")))
            AddProperty(New GenericProperty(Of SmartSenseEntityValueHolder)(Me, "LightFeedbackValue", New SmartSenseEntityValueHolder("Light Feedback", SmartSenseValueType.Numeric, SmartSenseCategory.Light, False, "LightFeedbackValueTemplate")))

            ' This must follow the AddProperty calls, because LightValue and LightFeedbackValue
            ' read their entries from Properties.
            LightValue.Value.ReferenceManagementEnabledProperty.Value = False
            LightFeedbackValue.Value.ReferenceManagementEnabledProperty.Value = False
            ' Save runs last, after reference management is switched off on both holders.
            Save()
        End Sub

        ''' <summary>
        ''' The CustomEnumProvider attribute on LightMode finds this method by its name string, so
        ''' renaming it breaks that link. It offers OnOff then Dimming, each as its integer value
        ''' paired with its enum description.
        ''' </summary>
        Private Function OnGetLightMode() As List(Of PropertyEnumMember)
            Return New List(Of PropertyEnumMember) From
                {
                    New PropertyEnumMember(CInt(SmartSenseLightMode.OnOff), EnumTools.GetEnumMemberDescription(GetType(SmartSenseLightMode), SmartSenseLightMode.OnOff)),
                    New PropertyEnumMember(CInt(SmartSenseLightMode.Dimming), EnumTools.GetEnumMemberDescription(GetType(SmartSenseLightMode), SmartSenseLightMode.Dimming))
                }
        End Function

#End Region

    End Class

#End Region

End Namespace
