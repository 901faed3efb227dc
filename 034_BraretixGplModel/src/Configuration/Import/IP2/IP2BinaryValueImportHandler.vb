' Imports BACnet binary value objects from the device's REST interface through the base handler.
' This handler only names the resource type, the import info type and the "ListBacnet" and
' "ReadBacnet" requests. Unlike the hardware handlers, it has no module number and adds no request
' parameters of its own. A reflection reader fills the import info from JSON.
Imports Braretix.Shared.ObjectRead
Imports Braretix.Shared.ObjectRead.Json
Imports Braretix.Gpl.Model.Platforms.IP2.DeviceTemplates
Imports Braretix.Gpl.Model.Configuration.IP2
Imports Braretix.Gpl.Model.Configuration

Namespace Configuration.Import.IP2

  Public Class IP2BinaryValueImportHandler
    Inherits IP2ResourceImportHandler

#Region "Properties"

#Region "IResourceImportHandler"

    Public Overrides ReadOnly Property ImportedObjectType As System.Type
      Get
        Return GetType(IP2BacnetBinaryValueResource)
      End Get
    End Property

    Public Overrides ReadOnly Property ImportInfoType As System.Type
      Get
        Return GetType(IP2BinaryValueImportInfo)
      End Get
    End Property

    ''' <summary>
    ''' These are the request names the base handler uses to list and read binary values.
    ''' </summary>
    Protected Overrides ReadOnly Property ListRequestName As String
      Get
        Return "ListBacnet"
      End Get
    End Property

    Protected Overrides ReadOnly Property ReadRequestName As String
      Get
        Return "ReadBacnet"
      End Get
    End Property

#End Region

#End Region

#Region "Constructors"

    Public Sub New(project As Project)
      MyBase.New(project)
    End Sub

#End Region

#Region "Methods"

#Region "Protected"

#End Region

#End Region

  End Class


  ''' <summary>
  ''' Import info for one binary value, keyed by its number and filled by the reader named in the
  ''' attribute.
  ''' </summary>
  <ObjectJsonReaderAttribute(GetType(IP2BinaryValueImportInfoJsonReader))>
  Public Class IP2BinaryValueImportInfo
    Inherits NumberBasedResourceImportInfo
    Implements IReadableObject

#Region "Constructors"

    Public Sub New(number As Integer)
      MyBase.New(number)
    End Sub

#End Region

  End Class

  Public Class IP2BinaryValueImportInfoJsonReader
    Inherits GenericJsonReflectionReader(Of IP2BinaryValueImportInfo)

#Region "Properties"

#Region "Base Implementation"

    ''' <summary>
    ''' Name comes from the "object-name" key here, not from "name" as in the hardware IO readers.
    ''' </summary>
    Private _PropertyReflectionReadInfos As List(Of IJsonProperyReflectionReadInfo) = New List(Of IJsonProperyReflectionReadInfo) From
      {
        New JsonProperyReflectionReadInfo(Of String)("Name", "object-name"),
        New JsonProperyReflectionReadInfo(Of String)("Description", "description")
      }

    Protected Overrides ReadOnly Property PropertyReflectionReadInfos As System.Collections.Generic.List(Of IJsonProperyReflectionReadInfo)
      Get
        Return _PropertyReflectionReadInfos
      End Get
    End Property

#End Region

#End Region

  End Class


End Namespace
