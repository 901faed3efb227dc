' Describes one register of a generic extension, read once from its XML node: name and key,
' read/write flag, endianness, data type, register kind, address, direction, default value and
' display settings, all then exposed read-only. Bit and Update registers also own a list of
' GenericExtensionBitfieldInfo built from their BitFields/BitField children, while other data
' types carry an SI unit instead. GenericExtensionManager finds registers by Name together with
' ReadWrite, and searches bit fields only inside Bit and Update registers, so both values matter
' for lookups.
Imports System.Xml
Imports Braretix.Shared.Xml

Namespace Configuration.Common
  ''' <summary>
  ''' This class represents each extension properties' type definitions
  ''' </summary>
  ''' <remarks></remarks>
  Public Class GenericExtensionRegisterInfo
    Implements IGenericExtensionPortInfo

#Region "Constructors"

    ''' <summary>
    ''' Instanciate a new object from a type definition node
    ''' </summary>
    ''' <param name="node">The type definition node</param>
    ''' <remarks></remarks>
    Public Sub New(node As XmlNode)
      m_Name = XmlTools.GetAttributeValue("name", node, String.Empty)
      ' Falls back to the name, so m_Name must be set first.
      m_Key = XmlTools.GetAttributeValue("key", node, m_Name)
      ' Parsed as an integer, and any non-zero value counts: "1" or "2" give True, while "0" or a
      ' missing attribute give False. Non-numeric text throws.
      m_ReadWrite = Integer.Parse(XmlTools.GetAttributeValue("readWrite", node, 0)) <> 0
      ' The attribute name starts with a capital E, and XML attribute names are case-sensitive.
      ' The number is stored as is and not interpreted here.
      m_Endianness = Integer.Parse(XmlTools.GetAttributeValue("Endianness", node, 0))
      ' Enum.Parse is called with ignoreCase True, so "bit" and "Bit" both work, and numeric text
      ' is accepted too. An unknown name throws ArgumentException and aborts the constructor.
      m_DataType = CType([Enum].Parse(GetType(GenericExtensionRegisterDataType), XmlTools.GetAttributeValue("dataType", node, GenericExtensionRegisterDataType.None), True), GenericExtensionRegisterDataType)
      m_RegisterType = CType([Enum].Parse(GetType(GenericExtensionRegisterType), XmlTools.GetAttributeValue("registerType", node, GenericExtensionRegisterType.RegisterTypeHoldingRegister), True), GenericExtensionRegisterType)
      ' A missing address gives -1.
      m_Address = Integer.Parse(XmlTools.GetAttributeValue("address", node, -1))
      m_Direction = CType([Enum].Parse(GetType(GenericExtensionRegisterDirection), XmlTools.GetAttributeValue("direction", node, GenericExtensionRegisterDirection.None), True), GenericExtensionRegisterDirection)
      ' Kept as Object. Only the exact text "NaN" is replaced by Single.NaN; any other value is
      ' stored as GetAttributeValue returns it.
      m_DefaultValue = XmlTools.GetAttributeValue("default", node, 0)
      If m_DefaultValue.ToString() = "NaN" Then
        m_DefaultValue = [Single].NaN
      End If
      ' Only the exact lowercase "true" counts. So useDefault is off unless written that way, and
      ' initialVisible is on unless some other text is written.
      m_UseDefault = XmlTools.GetAttributeValue("useDefault", node, "false") = "true"
      m_InitialVisible = XmlTools.GetAttributeValue("initialVisible", node, "true") = "true"


      ' Only Bit and Update registers read BitField children, and they never read siUnit, which
      ' stays -1. Other types ignore any BitField children.
      If m_DataType = GenericExtensionRegisterDataType.Bit OrElse m_DataType = GenericExtensionRegisterDataType.Update Then
        For Each nodeBitfield As XmlNode In node.SelectNodes("BitFields/BitField")
          ' Added in document order. GenericExtensionManager returns the first bit field whose
          ' name matches, so an earlier duplicate name shadows a later one.
          Bitfields.Add(New GenericExtensionBitfieldInfo(nodeBitfield))
        Next
      Else
        m_SiUnit = Integer.Parse(XmlTools.GetAttributeValue("siUnit", node, -1))
      End If

      m_BacnetEnumKey = XmlTools.GetAttributeValue("enumKeyBacnet", node, String.Empty)
      m_ShortStackEnumKey = XmlTools.GetAttributeValue("enumKeyShortStack", node, String.Empty)
      m_IsEnum = XmlTools.GetAttributeValue("isEnum", node, "false") = "true"
      m_ConversionUnit = XmlTools.GetAttributeValue("conversion", node, "true") = "true"

      ' Enum offsets are read only for enum registers, defaulting to 1 for BACnet and 0 for
      ' ShortStack; otherwise both stay 0.
      If IsEnum Then
        m_BacnetEnumOffset = Integer.Parse(XmlTools.GetAttributeValue("enumOffsetBacnet", node, 1))
        m_ShortStackEnumOffset = Integer.Parse(XmlTools.GetAttributeValue("enumOffsetShortStack", node, 0))
      End If
    End Sub

    Public ReadOnly Property Key As String
      Get
        Return m_Key
      End Get
    End Property

    Public ReadOnly Property ConversionUnit As Boolean Implements IGenericExtensionPortInfo.ConversionUnit
      Get
        Return m_ConversionUnit
      End Get
    End Property

    Public ReadOnly Property ShortStackEnumKey As String Implements IGenericExtensionPortInfo.ShortStackEnumKey
      Get
        Return m_ShortStackEnumKey
      End Get
    End Property

    Public ReadOnly Property ShortStackEnumOffset As Integer Implements IGenericExtensionPortInfo.ShortStackEnumOffset
      Get
        Return m_ShortStackEnumOffset
      End Get
    End Property

    Public ReadOnly Property BacnetEnumOffset As Integer Implements IGenericExtensionPortInfo.BacnetEnumOffset
      Get
        Return m_BacnetEnumOffset
      End Get
    End Property

    Public ReadOnly Property BacnetEnumKey As String Implements IGenericExtensionPortInfo.BacnetEnumKey
      Get
        Return m_BacnetEnumKey
      End Get
    End Property

    Public ReadOnly Property IsEnum As Boolean Implements IGenericExtensionPortInfo.IsEnum
      Get
        Return m_IsEnum
      End Get
    End Property

    Public ReadOnly Property UseDefault As Boolean Implements IGenericExtensionPortInfo.UseDefault
      Get
        Return m_UseDefault
      End Get
    End Property

    Public ReadOnly Property RegisterType As GenericExtensionRegisterType
      Get
        Return m_RegisterType
      End Get
    End Property

    Public ReadOnly Property DataType As GenericExtensionRegisterDataType
      Get
        Return m_DataType
      End Get
    End Property

    Public ReadOnly Property Address As Integer
      Get
        Return m_Address
      End Get
    End Property

    Public ReadOnly Property Name As String Implements IGenericExtensionPortInfo.Name
      Get
        Return m_Name
      End Get
    End Property

    Public ReadOnly Property DefaultValue As Object Implements IGenericExtensionPortInfo.DefaultValue
      Get
        Return m_DefaultValue
      End Get
    End Property

    Public ReadOnly Property ReadWrite As Boolean
      Get
        Return m_ReadWrite
      End Get
    End Property

    ''' <summary>
    ''' Returns the list instance itself, never Nothing; non-bit registers keep it empty.
    ''' </summary>
    Public ReadOnly Property Bitfields As List(Of GenericExtensionBitfieldInfo)
      Get
        Return m_Bitfields
      End Get
    End Property

    Public ReadOnly Property Endianness As Integer
      Get
        Return m_Endianness
      End Get
    End Property

    Public ReadOnly Property Direction As GenericExtensionRegisterDirection
      Get
        Return m_Direction
      End Get
    End Property

    Public ReadOnly Property InitialVisible As Boolean Implements IGenericExtensionPortInfo.InitialVisible
      Get
        Return m_InitialVisible
      End Get
    End Property

    Public ReadOnly Property SiUnit As Integer Implements IGenericExtensionPortInfo.SiUnit
      Get
        Return m_SiUnit
      End Get
    End Property


#End Region

    Private m_Key As String
    Private m_Name As String
    Private m_Address As Integer
    Private m_ReadWrite As Boolean
    Private m_DefaultValue As Object
    Private m_DataType As GenericExtensionRegisterDataType
    Private m_RegisterType As GenericExtensionRegisterType
    ''' <summary>
    ''' Created at declaration so it exists before the constructor body adds bit fields to it.
    ''' </summary>
    Private m_Bitfields As List(Of GenericExtensionBitfieldInfo) = New List(Of GenericExtensionBitfieldInfo)()
    Private m_Endianness As Integer
    Private m_Direction As GenericExtensionRegisterDirection
    Private m_UseDefault As Boolean = False
    Private m_InitialVisible As Boolean = True
    Private m_SiUnit As Integer = -1
    Private m_BacnetEnumKey As String = String.Empty
    Private m_ShortStackEnumKey As String = String.Empty
    Private m_BacnetEnumOffset As Integer = 0
    Private m_ShortStackEnumOffset As Integer = 0
    Private m_IsEnum As Boolean = False
    Private m_ConversionUnit As Boolean = True
  End Class

End Namespace
