' Describes one bit field of an extension register, read once from its XML node in the constructor
' and then exposed only through read-only properties. GenericExtensionBitfieldInfo implements
' IGenericExtensionPortInfo just as GenericExtensionRegisterInfo does, so code holding that
' interface can treat a register and one of its bit fields alike. GenericExtensionRegisterInfo
' creates these objects for its Bit and Update registers. SmartVueRegisterSelection is a separate
' small value that pairs a number with a flag telling whether the number names a register or is a
' constant.
Imports System.Xml
Imports Braretix.Shared.Xml

Namespace Configuration.Common
#Region "Structures"

  ''' <summary>
  ''' Immutable once built; a default instance has Value 0 and UseRegister False, so it prints as
  ''' "V0".
  ''' </summary>
  Public Structure SmartVueRegisterSelection

    Private m_Value As Integer
    Private m_UseRegister As Boolean

    ''' <summary>
    ''' Represents the register name or the constant value used to select value for one option to apply.
    ''' </summary>
    Public ReadOnly Property Value As Integer
      Get
        Return m_Value
      End Get
    End Property

    ''' <summary>
    ''' Determine if the value is a register or a static value.
    ''' </summary>
    Public ReadOnly Property UseRegister As Boolean
      Get
        Return m_UseRegister
      End Get
    End Property

    Public Sub New(value As Integer, useRegister As Boolean)
      m_Value = value
      m_UseRegister = useRegister
    End Sub

    Public Overrides Function ToString() As String
      ' The prefix marks the kind: New(12, True) prints "R12" and New(12, False) prints "V12".
      If UseRegister Then Return String.Format("R{0}", Value)
      Return String.Format("V{0}", Value)
    End Function

  End Structure

#End Region

#Region "Classes Definition"

  ''' <summary>
  ''' Register value represents kind of enum value in from SmartVue
  ''' </summary>
  Public Class GenericExtensionBitfieldInfo
    Implements IGenericExtensionPortInfo

#Region "Constructors"

    ''' <summary>
    ''' Instanciate a new object from a bitfield node
    ''' </summary>
    ''' <param name="node">The type definition node</param>
    ''' <remarks></remarks>
    Public Sub New(node As XmlNode)
      m_Name = XmlTools.GetAttributeValue("name", node, String.Empty)
      ' Needs m_Name set first, because the key equals the name when the key attribute is absent.
      m_Key = XmlTools.GetAttributeValue("key", node, m_Name)
      ' Without offset and length attributes the field starts at offset 0 and is 1 wide.
      m_Offset = XmlTools.GetAttributeValue("offset", node, 0)
      m_Length = XmlTools.GetAttributeValue("length", node, 1)
      ' Flags compare against the exact lowercase text "true", so "True" or "1" read as False. For
      ' conversion, which defaults to "true", any written value other than "true" turns it off.
      m_UseDefault = XmlTools.GetAttributeValue("useDefault", node, "false") = "true"
      m_DefaultValue = XmlTools.GetAttributeValue("default", node, 0)
      m_BacnetEnumKey = XmlTools.GetAttributeValue("enumKeyBacnet", node, String.Empty)
      m_ShortStackEnumKey = XmlTools.GetAttributeValue("enumKeyShortStack", node, String.Empty)
      m_IsEnum = XmlTools.GetAttributeValue("isEnum", node, "false") = "true"
      m_ConversionUnit = XmlTools.GetAttributeValue("conversion", node, "true") = "true"

      ' Enum offsets are read only when isEnum is "true"; otherwise both stay 0 from their
      ' initializers even if the attributes are present. The defaults differ, 1 for BACnet and 0
      ' for ShortStack, and a non-numeric value makes Integer.Parse throw out of the constructor.
      If IsEnum Then
        m_BacnetEnumOffset = Integer.Parse(XmlTools.GetAttributeValue("enumOffsetBacnet", node, 1))
        m_ShortStackEnumOffset = Integer.Parse(XmlTools.GetAttributeValue("enumOffsetShortStack", node, 0))
      End If

      m_InitialVisible = XmlTools.GetAttributeValue("initialVisible", node, "true") = "true"
      ' A missing siUnit gives -1.
      m_SiUnit = Integer.Parse(XmlTools.GetAttributeValue("siUnit", node, -1))
    End Sub

    ''' <summary>
    ''' Field initializers run before the constructor body, so these defaults survive only where the
    ''' constructor skips an assignment, as with the enum offsets.
    ''' </summary>
    Private m_Key As String = String.Empty
    Private m_Name As String = String.Empty
    Private m_Offset As Integer
    Private m_Length As Integer
    Private m_DefaultValue As Integer
    Private m_UseDefault As Boolean = False
    Private m_IsEnum As Boolean = False
    Private m_BacnetEnumOffset As Integer = 0
    Private m_ShortStackEnumOffset As Integer = 0
    Private m_InitialVisible As Boolean = True
    Private m_SiUnit As Integer = -1
    Private m_BacnetEnumKey As String = String.Empty
    Private m_ShortStackEnumKey As String = String.Empty
    Private m_ConversionUnit As Boolean = True

#End Region

#Region "Attributes"
    ''' <summary>
    ''' Gets the key.
    ''' </summary>
    ''' <value>
    ''' The key.
    ''' </value>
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

    Public ReadOnly Property ShortStackEnumOffset As Integer Implements IGenericExtensionPortInfo.ShortStackEnumOffset
      Get
        Return m_ShortStackEnumOffset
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

    ''' <summary>
    ''' Exposed as Object for the interface; here it is always a boxed Integer.
    ''' </summary>
    Public ReadOnly Property DefaultValue As Object Implements IGenericExtensionPortInfo.DefaultValue
      Get
        Return m_DefaultValue
      End Get
    End Property

    Public ReadOnly Property Name As String Implements IGenericExtensionPortInfo.Name
      Get
        Return m_Name
      End Get
    End Property

    Public ReadOnly Property Offset As Integer
      Get
        Return m_Offset
      End Get
    End Property

    Public ReadOnly Property Length As Integer
      Get
        Return m_Length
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

  End Class

#End Region

End Namespace
