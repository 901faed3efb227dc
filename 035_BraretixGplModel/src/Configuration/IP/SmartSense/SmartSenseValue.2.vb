' Defines the helper types around SmartSenseValue: event argument classes, marker attributes and
' an XML writer. The event arguments carry a value and, for user events, the ISmartSenseValueUser
' involved, plus whether that user was the last one on removal. The attributes are declared with
' AllowMultiple, so one member can carry several of them to list its supported input types,
' internal values or system values. The writer serializes a SmartSenseValue, writing its data
' source as a nested object and adding ID and TYPE attributes to the node.
Imports Braretix.Shared.Core
Imports Braretix.Shared.Properties
Imports System.Xml
Imports Braretix.Shared.Xml
Imports Braretix.Gpl.Model.Configuration.IP.SmartSense.Bacnet

Namespace Configuration.IP.SmartSense


  ' Class to hold the value of a SmartSense specific value
  Public Class SmartSenseValueEventArgs

    Inherits EventArgs

#Region "Property"

    ''' <summary>
    ''' Set only by the constructor, so the value cannot change after the event is raised.
    ''' </summary>
    Private m_Value As SmartSenseValue
    Public ReadOnly Property Value() As SmartSenseValue
      Get
        Return (Me.m_Value)
      End Get
    End Property

#End Region

#Region "ctor"

    Public Sub New(ByVal value As SmartSenseValue)
      Me.m_Value = value
    End Sub

#End Region

  End Class

  ''' <summary>
  ''' AllowMultiple lets one member declare several supported input types by repeating the
  ''' attribute.
  ''' </summary>
  <AttributeUsage(AttributeTargets.All Or AttributeTargets.[Property] Or AttributeTargets.Field, AllowMultiple:=True)> _
  Public Class SupportedSmartSenseInputTypeAttribute

    Inherits Attribute

#Region "Property"

    Private m_InputType As SmartSenseInputType
    Public ReadOnly Property InputType() As SmartSenseInputType
      Get
        Return (Me.m_InputType)
      End Get
    End Property

#End Region

#Region "ctor"

    Public Sub New(ByVal inputType As SmartSenseInputType)
      Me.m_InputType = inputType
    End Sub

#End Region

  End Class

  ' Class to hold the value of a SmartSense specific value
  Public Class SmartSenseValueUserEventArgs

    Inherits EventArgs

#Region "Property"

    Private m_Value As SmartSenseValue
    Public ReadOnly Property Value() As SmartSenseValue
      Get
        Return (Me.m_Value)
      End Get
    End Property

    Private m_User As ISmartSenseValueUser
    Public ReadOnly Property User() As ISmartSenseValueUser
      Get
        Return (Me.m_User)
      End Get
    End Property

#End Region

#Region "ctor"

    ''' <summary>
    ''' Both references are stored as given, with no null checks, so either can be Nothing.
    ''' </summary>
    Public Sub New(ByVal value As SmartSenseValue, ByVal user As ISmartSenseValueUser)
      Me.m_Value = value
      Me.m_User = user
    End Sub

#End Region

  End Class

  ''' <summary>
  ''' Used for removals, adding a flag that tells handlers whether the removed user was the value's
  ''' last one.
  ''' </summary>
  Public Class SmartSenseValueUserRemovedEventArgs

    Inherits SmartSenseValueUserEventArgs

#Region "Property"

    Private m_IsLastUser As Boolean
    Public ReadOnly Property IsLastUser() As Boolean
      Get
        Return (Me.m_IsLastUser)
      End Get
    End Property

#End Region

#Region "ctor"

    Public Sub New(ByVal value As SmartSenseValue, ByVal user As ISmartSenseValueUser, ByVal isLastUser As Boolean)
      MyBase.New(value, user)
      Me.m_IsLastUser = isLastUser
    End Sub

#End Region

  End Class

  Public Class SmartSenseValueXmlWriter
    Inherits ComponentXmlWriter

#Region "Property"

    ''' <summary>
    ''' Shadows the base property with a typed view; the getter casts, so a non-SmartSenseValue
    ''' object in the base property makes it throw.
    ''' </summary>
    Public Shadows Property ObjectToWrite() As SmartSenseValue
      Get
        Return (CType(MyBase.ObjectToWrite, SmartSenseValue))
      End Get
      Set(ByVal value As SmartSenseValue)
        MyBase.ObjectToWrite = value
      End Set
    End Property

#End Region

    Public Overrides Function CanWrite(ByVal objectType As Type) As Boolean
      ' Accepts SmartSenseValue and any type derived from it.
      Return GetType(SmartSenseValue).IsAssignableFrom(objectType)
    End Function

    Protected Overrides Sub WritePropertyToXmlNode(ByVal prop As ObjectProperty, ByVal node As XmlNode)
      ' The DataSource property is matched by reference, and its value is written as a whole
      ' nested object instead of going through the base property write; a Nothing value writes
      ' nothing.
      If prop Is ObjectToWrite.DataSource Then
        'Serialize what's in the DataSource property (can be an PropertySyncMaster, another Channel and so on...)
        If Not prop.Value Is Nothing Then
          ObjectXmlHelper.WriteToXmlNode(prop.Value, node, False, WriterResolver)
        End If
      Else
        MyBase.WritePropertyToXmlNode(prop, node)
      End If
    End Sub

    Protected Overrides Sub WriteVirtualPropertiesToXmlNode(ByVal node As System.Xml.XmlNode)
      ' The base virtual properties are written first, and the attribute steps below then work on
      ' that result.
      MyBase.WriteVirtualPropertiesToXmlNode(node)

      ' HACK for SmartSense : When computing Crc Datas, "ID" property should not be written into XML pages.
      If Not ObjectToWrite.IsComputingConfigurationCrcData Then
        XmlTools.InsertAttribute(Keywords.ID, node, ObjectToWrite.Index, 0)
      End If

      XmlTools.MoveAttribute(Keywords.NAME, node)
      ' TYPE comes from the value's Type, so it is written even when ID is skipped.
      XmlTools.InsertAttribute(Keywords.TYPE, node, ObjectToWrite.Type.ToString(), 2)
    End Sub
  End Class

  ''' <summary>
  ''' Unlike the input-type attribute, this one is limited to properties and fields.
  ''' </summary>
  <AttributeUsage(AttributeTargets.Property Or AttributeTargets.Field, AllowMultiple:=True)> _
  Public Class SupportsSmartSenseInternalValueAttribute

    Inherits Attribute

#Region "Property"

    Private m_InternalValue As SmartSenseInternalValues
    Public ReadOnly Property InternalValue() As SmartSenseInternalValues
      Get
        Return (Me.m_InternalValue)
      End Get
    End Property

    Private m_IsSupported As Boolean
    Public ReadOnly Property IsSupported() As Boolean
      Get
        Return (Me.m_IsSupported)
      End Get
    End Property

#End Region

#Region "ctor"

    Public Sub New(ByVal internalValue As SmartSenseInternalValues)
      ' Omitting the flag marks the internal value as supported; pass False to mark it explicitly
      ' unsupported.
      Me.New(internalValue, True)
    End Sub

    Public Sub New(ByVal internalValue As SmartSenseInternalValues, ByVal isSupported As Boolean)

      ' Set values
      Me.m_InternalValue = internalValue
      Me.m_IsSupported = isSupported

    End Sub

#End Region

  End Class

  <AttributeUsage(AttributeTargets.Property Or AttributeTargets.Field, AllowMultiple:=True)> _
Public Class SupportsSmartSenseSystemValueAttribute

    Inherits Attribute

#Region "Property"

    Private m_SystemValue As SmartSenseSystemValues
    Public ReadOnly Property SystemValue() As SmartSenseSystemValues
      Get
        Return (Me.m_SystemValue)
      End Get
    End Property

    Private m_IsSupported As Boolean
    Public ReadOnly Property IsSupported() As Boolean
      Get
        Return (Me.m_IsSupported)
      End Get
    End Property

#End Region

#Region "ctor"

    Public Sub New(ByVal systemValue As SmartSenseSystemValues)
      ' Same default as the internal-value attribute: with only a system value given, IsSupported
      ' is True.
      Me.New(systemValue, True)
    End Sub

    Public Sub New(ByVal systemValue As SmartSenseSystemValues, ByVal isSupported As Boolean)

      ' Set values
      Me.m_SystemValue = systemValue
      Me.m_IsSupported = isSupported

    End Sub

#End Region

  End Class

End Namespace
