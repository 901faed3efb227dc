Imports System.Xml
Imports System.Runtime.InteropServices
Imports System.Collections.Generic
Imports Braretix.Shared.Runtime
Imports Braretix.Shared.Xml
Imports Braretix.Shared.Tools
Imports Braretix.Network.Data.Lon.Drf

Namespace Lon.Lns
  ''' <summary>
  ''' Represents an instance of configuration property on the LNS network.
  ''' </summary>
  Public Class LnsConfigurationProperty : Inherits ConfigurationProperty
    Implements ILnsEntity

    ''Declaration
#Region "Declaration"


    ''' <summary>
    ''' The lcaConfigProperty interop object.
    ''' </summary>
    Private m_LnsConfigurationProperty As Echelon.LNS.Interop.LcaConfigProperty

    ''' <summary>
    ''' The programmatic name.
    ''' </summary>
    Private m_ProgrammaticName As String

    ''' <summary>
    ''' The format of this configuration property. It is used when the configuration property has a different format than the
    ''' owner object.
    ''' </summary>
    Private m_Format As TypeFormatInfo

    ''' <summary>
    ''' The raw length of this configuration property.
    ''' </summary>
    Private m_Length As Integer = -1

    ''' <summary>
    ''' The raw maximum length of this configuration property.
    ''' </summary>
    Private m_MaxLength As Integer = -1

    ''' <summary>
    ''' True if the type of this placeholder CP is inherited.
    ''' </summary>
    Private m_TypeInherited As Boolean

    ''' <summary>
    ''' True if this CP is an NCI.
    ''' </summary>
    Private m_IsNci As Boolean

    ''' <summary>
    ''' The default value for one element.
    ''' </summary>
    Private m_DefaultValue As Byte()

    ''' <summary>
    ''' The elements of this placeholder configuration property. This is filled at object initialization depending on the Dimension.
    ''' </summary>
    Private m_Elements As List(Of IConfigurationPropertyElement)

#End Region 'Declaration

    ''Properties
#Region "Properties"

    Public Overrides Property Name() As String
      Get
        Try
          Return Me.m_LnsConfigurationProperty.Name
        Catch ex As Exception
          ErrorManager.LogErrorBackgroundOnly(ex)
          Throw
        End Try
      End Get
      Set(ByVal value As String)
        Try
          Me.m_LnsConfigurationProperty.Name = value
        Catch ex As Exception
          ErrorManager.LogErrorBackgroundOnly(ex)
          Throw
        End Try
      End Set
    End Property

    Public Overrides ReadOnly Property ProgrammaticName() As String
      Get
        ' A name read from the device template takes precedence. When none was set, the LNS name
        ' is cached on first read, so later renames through Name do not change this value.
        If String.IsNullOrEmpty(m_ProgrammaticName) Then
          m_ProgrammaticName = Name
        End If
        Return m_ProgrammaticName
      End Get
    End Property

    Public Overrides ReadOnly Property Format() As TypeFormatInfo
      Get
        ' A placeholder CP owned by a network variable always reports the variable's current
        ' format, ignoring any cached one.
        If TypeInherited AndAlso TypeOf Owner Is INetworkVariable Then
          Return DirectCast(Owner, INetworkVariable).Format
        End If
        ' Built once from the LNS format name, scope and device program ID. ChangeFormat and
        ' ResetFormat replace it.
        If m_Format Is Nothing Then
          Try
            m_Format = New TypeFormatInfo(Me.m_LnsConfigurationProperty.FormatName, CType(Me.m_LnsConfigurationProperty.Mode, FileScope), Me.Device.ProgramId)
          Catch ex As Exception
            ErrorManager.LogErrorBackgroundOnly(ex, "The CP " & Path & " caused an exception when creating the format. The error was: ")
            Throw
          End Try
        End If
        Return m_Format
      End Get
    End Property

    Public ReadOnly Property Dimension() As Integer
      Get
        Try
          Return Me.m_LnsConfigurationProperty.Dimension
        Catch ex As Exception
          ErrorManager.LogErrorBackgroundOnly(ex)
          Throw
        End Try
      End Get
    End Property

    ''' <summary>
    ''' Gets the lcaConfigProperty interop object associated to this instance.
    ''' </summary>
    ''' <value>The LCA configuration property.</value>
    Friend ReadOnly Property LnsConfigurationProperty() As Echelon.LNS.Interop.LcaConfigProperty
      Get
        Return Me.m_LnsConfigurationProperty
      End Get
    End Property

    Public Overrides ReadOnly Property MaxLength() As Integer
      Get
        ' -1 means no template maximum was read, so the maximum falls back to the current length.
        If m_MaxLength = -1 Then
          Return Length
        End If
        Return m_MaxLength
      End Get
    End Property

    Public Overrides ReadOnly Property Length() As Integer

      Get
        ' For placeholder CPs the size comes from the resolved type, so a format change on the
        ' owner changes the length without touching the cached value.
        If TypeInherited AndAlso Format IsNot Nothing AndAlso Format.TypeRootNode IsNot Nothing Then
          Return Format.TypeRootNode.NodeInfo.Size
        End If

        ' -1 marks the byte length as not read yet. It is fetched from LNS once and kept.
        If Me.m_Length = -1 Then
          Try
            Me.m_Length = Me.m_LnsConfigurationProperty.ByteLength
          Catch ex As Exception
            ErrorManager.LogErrorBackgroundOnly(ex)
            Throw
          End Try
        End If
        Return Me.m_Length : End Get
    End Property

    Public Overrides ReadOnly Property Flags() As ConfigurationPropertyFlags
      Get
        Try
          Return Me.m_LnsConfigurationProperty.FlagsByte
        Catch ex As Exception
          ErrorManager.LogErrorBackgroundOnly(ex)
          Throw
        End Try
      End Get
    End Property

    Public Overrides ReadOnly Property TypeIndex() As Integer
      Get
        ' Inherited types report the owner's type index instead of the LNS value.
        If TypeInherited AndAlso Format IsNot Nothing AndAlso Format.TypeRootNode IsNot Nothing Then
          Return Format.TypeRootNode.NodeInfo.TypeIndex
        End If
        Try
          Return Me.m_LnsConfigurationProperty.TypeIndex
        Catch ex As Exception
          ErrorManager.LogErrorBackgroundOnly(ex)
          Throw
        End Try
      End Get
    End Property

    Public Overrides ReadOnly Property TypeScope() As FileScope
      Get
        ' Inherited types report the scope of the owner's type file instead of the LNS mode.
        If TypeInherited AndAlso Format IsNot Nothing AndAlso Format.TypeRootNode IsNot Nothing Then
          Return Format.TypeRootNode.NodeInfo.TypeFile.Scope
        End If
        Try
          Return Me.m_LnsConfigurationProperty.Mode
        Catch ex As Exception
          ErrorManager.LogErrorBackgroundOnly(ex)
          Throw
        End Try
      End Get
    End Property

    ''' <summary>
    ''' Gets True if this configuration property is of type placeholder, meaning its format
    ''' is defined by the owner object.
    ''' </summary>
    Public Overrides ReadOnly Property TypeInherited() As Boolean
      Get
        Return Me.m_TypeInherited
      End Get
    End Property

    Public Overrides ReadOnly Property IsNci() As Boolean
      Get
        Return Me.m_IsNci
      End Get
    End Property

    Public Overrides ReadOnly Property DefaultValue() As Byte()
      Get
        Return Me.m_DefaultValue
      End Get
    End Property

    Public Overrides ReadOnly Property Elements() As List(Of IConfigurationPropertyElement)
      Get
        ' Built on first use with one element per LNS dimension. Template initialization fills it
        ' up front with explicit offsets instead.
        If m_Elements Is Nothing Then
          m_Elements = New List(Of IConfigurationPropertyElement)()
          For i As Integer = 0 To Dimension - 1
            m_Elements.Add(New LnsConfigurationPropertyElement(Me, i))
          Next
        End If
        Return m_Elements
      End Get
    End Property

#End Region 'Properties

    '' Constructor
#Region "Constructor"

    ''' <summary>
    ''' Initializes a new instance of the <see cref="LnsConfigurationProperty"/> class.
    ''' </summary>
    ''' <param name="owner">The owner object of this instance.</param>
    ''' <param name="lnsConfigProperty">The LCA configuration property.</param>
    Public Sub New(ByVal owner As RootEntity, ByVal lnsConfigProperty As Echelon.LNS.Interop.LcaConfigProperty)
      MyBase.New(owner)
      Me.m_LnsConfigurationProperty = lnsConfigProperty
    End Sub

    ''' <summary>
    ''' Initializes a new instance of the <see cref="LnsConfigurationProperty"/> class.
    ''' </summary>
    ''' <param name="owner">The owner object of this instance.</param>
    Public Sub New(ByVal owner As RootEntity)
      ' This constructor leaves the interop object unset, so InitializeFromDeviceTemplate must run
      ' before any member that reads it.
      MyBase.New(owner)
    End Sub

#End Region 'Constructor

    ''Public Shared
#Region "Public Shared"


#End Region 'Public Shared

    ''Friend Shared Methods
#Region "Friend Shared Methods"


#End Region 'Friend Shared Methods

    ''Public Methods
#Region "Public Methods"

    ''' <summary>
    ''' Initializes this instance using the specified devicetemplate node.
    ''' </summary>
    ''' <param name="cpNode">The cp node.</param>
    Public Overrides Sub InitializeFromDeviceTemplate(ByVal cpNode As XmlNode)
      m_ProgrammaticName = XmlTools.GetAttributeValue("name", cpNode)
      m_Length = CInt(XmlTools.GetAttributeValue("length", cpNode))
      ' Templates give a single length, used as both the current and the maximum length. The
      ' element offsets below step by it.
      m_MaxLength = m_Length
      m_TypeInherited = CBool(XmlTools.GetAttributeValue("inherited", cpNode, False))
      m_IsNci = CBool(XmlTools.GetAttributeValue("isNci", cpNode, False))
      Dim formatName As String = XmlTools.GetAttributeValue("fullTypeName", cpNode)
      If Device IsNot Nothing Then
        m_Format = New TypeFormatInfo(formatName, Device.ProgramId)
      Else
        m_Format = New TypeFormatInfo(formatName)
      End If

      Dim lnsConfigProperties As Echelon.LNS.Interop.LcaConfigProperties
      Dim index As Integer
      ' The matching LNS object is taken by position, using the count of CPs already on the owner
      ' as the index. CPs must be initialized in LNS collection order, and each must be added to
      ' the owner before the next one is initialized.
      If TypeOf Owner Is ILonMarkObject Then
        lnsConfigProperties = DirectCast(DirectCast(LonMarkObject, LnsLonMarkObject).LnsInteropLonMarkObject.ConfigProperties, Echelon.LNS.Interop.LcaConfigProperties)
        index = DirectCast(LonMarkObject, LnsLonMarkObject).ConfigurationProperties.Count
      Else
        lnsConfigProperties = CType(DirectCast(Owner, LnsNetworkVariable).LnsInteropNetworkVariable.ConfigProperties, Echelon.LNS.Interop.LcaConfigProperties)
        index = CType(Owner, LnsNetworkVariable).ConfigurationProperties.Count
      End If
      Me.m_LnsConfigurationProperty = CType(lnsConfigProperties.Item(index), Echelon.LNS.Interop.LcaConfigProperty)

      Me.m_Elements = New List(Of IConfigurationPropertyElement)()
      Dim elementCount As Integer = CInt(XmlTools.GetAttributeValue("dimension", cpNode, 1))
      Dim offset As Integer = CInt(XmlTools.GetAttributeValue("offset", cpNode))
      ' For example, offset 4, length 2 and dimension 3 give elements at offsets 4, 6 and 8.
      For j As Integer = 0 To elementCount - 1
        Dim element As New LnsConfigurationPropertyElement(Me, j, offset + (j * m_MaxLength))
        Me.m_Elements.Add(element)
      Next

      ' When the template type differs from the owner variable's type, the variable's format is
      ' applied and written to LNS.
      If TypeInherited AndAlso TypeOf Owner Is INetworkVariable Then
        Dim nv As INetworkVariable = CType(Owner, INetworkVariable)
        If m_Format.Type <> nv.Format.Type Then
          ChangeFormat(nv.Format, True)
        End If
      End If

      Dim defaultValueText As String = XmlTools.GetAttributeValue("defaultValue", cpNode, String.Empty)
      ' The hex text is left-padded to two digits per byte. For example, length 2 and "1F" become
      ' "001F". An absent value pads to all zeros and stays empty only when the length is 0.
      defaultValueText = defaultValueText.PadLeft(m_Length * 2, "0"c)
      If Not String.IsNullOrEmpty(defaultValueText) Then
        m_DefaultValue = ArrayTools.ConvertStringToByteArray(defaultValueText)
      End If
    End Sub

    Public Overrides Sub ChangeFormat(ByVal newFormat As TypeFormatInfo, ByVal permanent As Boolean)
      ' A new format is accepted only when its size equals the current length, or when clearing
      ' with Nothing. Otherwise the call changes nothing and raises no error.
      If newFormat Is Nothing OrElse (newFormat.TypeRootNode IsNot Nothing AndAlso newFormat.TypeRootNode.NodeInfo.Size = Length) Then
        m_Format = newFormat
        If Me.m_Format IsNot Nothing Then
          m_Length = Me.m_Format.TypeRootNode.NodeInfo.Size
        End If
        ' Elements whose format differs from the new one are reset.
        For Each element As LnsConfigurationPropertyElement In Me.Elements
          If element.Format <> newFormat Then
            element.ResetFormat()
          End If
        Next

        ' Only a permanent change is written to the LNS object. Clearing writes an empty format
        ' name.
        If permanent Then
          Try
            If Me.m_Format IsNot Nothing Then
              Me.m_LnsConfigurationProperty.FormatName = Me.m_Format.FullFormatName
            Else
              Me.m_LnsConfigurationProperty.FormatName = String.Empty
            End If
          Catch ex As Exception
            ErrorManager.LogErrorBackgroundOnly(ex)
            Throw
          End Try
        End If
      End If
    End Sub

    Public Overrides Sub ResetFormat()
      ' The LNS format name is cleared first, then the cached format is dropped. The next Format
      ' read rebuilds it from LNS.
      Me.m_LnsConfigurationProperty.FormatName = String.Empty
      ChangeFormat(Nothing, False)
    End Sub

#End Region 'Public Methods


  End Class
End Namespace
