' Builds one generic extension from its XML node. It reads the id, module type, module number and
' name, and resolves placeholders in the name against shared properties of OdmInfo. Each
' Registers/Register child becomes a GenericExtensionRegisterInfo, kept in document order.
' GenericExtensionManager creates these objects and keeps only those whose resolved name is
' non-empty, as IsSupported reports.
Imports System.Text.RegularExpressions
Imports System.Xml
Imports Braretix.Gpl.Info.Odm
Imports Braretix.Shared.Runtime
Imports Braretix.Shared.Xml

Namespace Configuration.Common
#Region "Classes Definition"
#If False Then ' Older copies of the enums; GenericExtensionRegister*.vb hold the ones in use.

  ''' <summary>
  ''' Sits inside #If False, so these enums are never compiled and editing them changes nothing.
  ''' </summary>
  Public Enum GenericExtensionRegisterDataType
    None
    F32
    U32
    I32
    U16
    I16
    U8
    I8
    Bit

    ''' <summary>
    ''' This register only consist in peripheral refresh, the micro wil not access to this register.
    ''' </summary>
    ''' <remarks></remarks>
    Update
  End Enum

  Public Enum GenericExtensionRegisterType
    RegisterTypeHoldingRegister
    RegisterTypeInputRegisters
  End Enum

  Public Enum GenericExtensionRegisterDirection
    ''' <summary>
    ''' Just update by a slave to micro or a micro to the slave.
    ''' </summary>
    None
    DInput
    DOutput
    AInput
    AOutput
    AInputOuput
  End Enum

#End If
#End Region

  ''' <summary>
  ''' This class represents each extension properties' type definitions
  ''' </summary>
  ''' <remarks></remarks>
  Public Class GenericExtensionInfo

    Public ReadOnly Property StaticExtensionIndex As Integer
      Get
        Return m_StaticExtensionIndex
      End Get
    End Property


    Public ReadOnly Property GenericExtensionRegisterDataInfos As List(Of GenericExtensionRegisterInfo)
      Get
        Return m_GenericExtensionProperties
      End Get
    End Property

    Public ReadOnly Property Name As String
      Get
        Return m_Name
      End Get
    End Property

    Public ReadOnly Property ModuleType As String
      Get
        Return m_ModuleType
      End Get
    End Property

    Public ReadOnly Property IsSupported As Boolean
      Get
        Return Not String.IsNullOrEmpty(Name)
      End Get
    End Property

    Public ReadOnly Property ExtensionId As Integer
      Get
        Return m_ExtensionId
      End Get
    End Property

#Region "Constructors"

    ''' <summary>
    ''' Instanciate a new object from a type definition node
    ''' </summary>
    ''' <param name="node">The type definition node</param>
    ''' <remarks></remarks>
    Public Sub New(node As XmlNode)
      m_GenericExtensionProperties = New List(Of GenericExtensionRegisterInfo)()
      m_StaticExtensionIndex = -1
      m_Name = XmlTools.GetAttributeValue("name", node, String.Empty)
      ' A missing id or moduleNumber gives -1; a non-numeric value makes Integer.Parse throw out
      ' of the constructor.
      m_ExtensionId = Integer.Parse(XmlTools.GetAttributeValue("id", node, "-1"))
      m_ModuleType = XmlTools.GetAttributeValue("moduleType", node, String.Empty)
      m_StaticExtensionIndex = Integer.Parse(XmlTools.GetAttributeValue("moduleNumber", node, "-1"))

      ' Matches {key} or {key:default}; the key stops at whitespace, a colon or a closing brace,
      ' and the default runs up to the next closing brace.
      Dim regexPattern As String = "\{(\s*)?(?<key>[^}:\s]+)\s*(:\s*(?<defaultValue>[^}]+))?(\s*)?\}"

      ' RightToLeft visits the last placeholder first; Replace swaps every identical occurrence of
      ' the matched text, not only this one.
      Dim generateNameMatches As MatchCollection = Regex.Matches(m_Name, regexPattern, RegexOptions.RightToLeft)
      For Each generateNameMatche As Match In generateNameMatches
        If generateNameMatche.Groups("key").Success Then
          Dim odmProperty As Reflection.PropertyInfo = GetType(OdmInfo).GetProperty(generateNameMatche.Groups("key").Value)
          If odmProperty Is Nothing Then
            ' When OdmInfo has no property of that name, the placeholder becomes its default. For
            ' example, "IO {Zone:A}" gives "IO A" if there is no Zone property. With no default
            ' the placeholder is simply removed, since a failed group's Value is empty.
            m_Name = m_Name.Replace(generateNameMatche.Value, generateNameMatche.Groups("defaultValue").Value)
          Else
            ' Passing Nothing as the target reads the property as a shared member.
            Dim value As String = CStr(odmProperty.GetValue(Nothing, Nothing))
            If String.IsNullOrEmpty(value) Then
              ' An empty property value blanks the whole name rather than only the placeholder.
              ' That makes IsSupported False and keeps the extension out of the manager's list.
              m_Name = value
            Else
              m_Name = m_Name.Replace(generateNameMatche.Value, value)
            End If
          End If
        End If
      Next


      For Each nodeRegister As XmlNode In node.SelectNodes("Registers/Register")
        GenericExtensionRegisterDataInfos.Add(New GenericExtensionRegisterInfo(nodeRegister))
      Next
    End Sub


    Private m_GenericExtensionProperties As List(Of GenericExtensionRegisterInfo)

    Private m_ExtensionId As Integer

    Private m_ModuleType As String

    Private m_Name As String

    Private m_StaticExtensionIndex As Integer


#End Region

  End Class
End Namespace
