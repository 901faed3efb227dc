' Turns XML device-template nodes into REST request descriptions, then into
' GenericRequestCreationInfo objects that are ready to send. DeviceRestComponentRequestInfo reads
' the method, API version, URI and encoding from its node, plus its Part, Parameter and Header
' children, creating a DeviceRestComponentRequestPartInfo for each Part. GetCreationInfo appends a
' query string to the URI, copies the headers and picks a simple or multipart body. Its overloads
' then pass the URI, headers and part fields through DeviceRestComponent.FormatParameters, using
' ComponentFormatParameter values given directly or by an IComponentFormatParameterProvider.
Imports Braretix.Network.Data.Rest.Enumerations
Imports Braretix.Network.Data.Rest.Requests
Imports Braretix.Shared.Xml
Imports RestSharp
Imports System.Xml

Namespace Platforms.IP2.DeviceTemplates
  ''' <summary>
  ''' Pairs a value with an optional pattern; the one-argument constructor leaves Pattern as
  ''' Nothing. Instances fill the string-keyed dictionaries passed to GetCreationInfo.
  ''' </summary>
  Public Class ComponentFormatParameter
    Public Sub New(value As String)
      Me.New(value, Nothing)
    End Sub

    Public Sub New(value As String, pattern As String)
      _Value = value
      _Pattern = pattern
    End Sub

    Public ReadOnly Property Value As String
    Public ReadOnly Property Pattern As String
  End Class

#Region "REST components"
  ''' <summary>
  ''' Holds describing information for virtual device resource REST request part.
  ''' </summary>
  Public Class DeviceRestComponentRequestPartInfo
    Public Sub New(node As XmlNode)
      _Name = XmlTools.GetAttributeValue("name", node, String.Empty)
      _Filename = XmlTools.GetAttributeValue("file", node, String.Empty)
      _ContentType = XmlTools.GetAttributeValue("contentType", node, String.Empty)
      ' A missing encoding attribute falls back to "NotDefined"; any other text must name a
      ' BodyType member, because Enum.Parse throws an ArgumentException otherwise.
      _Encoding = CType([Enum].Parse(GetType(BodyType), XmlTools.GetAttributeValue("encoding", node, "NotDefined")), BodyType)
    End Sub

    Public ReadOnly Property Name As String
    Public ReadOnly Property Filename As String
    Public ReadOnly Property ContentType As String
    Public ReadOnly Property Encoding As BodyType
  End Class

  ''' <summary>
  ''' Holds describing information for virtual device resource REST request.
  ''' </summary>
  Public Class DeviceRestComponentRequestInfo
    Public Sub New(node As XmlNode)
      m_Name = node.Name
      ' The method attribute falls back to an empty string, so a node without it, or with a name
      ' that is not a Method member, makes Enum.Parse throw.
      m_Method = CType([Enum].Parse(GetType(Method), XmlTools.GetAttributeValue("method", node, String.Empty)), Method)
      ' The attribute text is converted to UInteger, so the "2" fallback gives 2 and non-numeric
      ' text throws an InvalidCastException.
      m_ApiVersion = CType(XmlTools.GetAttributeValue("apiVersion", node, DefaultAPIVersion), UInteger)
      m_Uri = XmlTools.GetAttributeValue("uri", node, String.Empty)
      m_Encoding = CType([Enum].Parse(GetType(BodyType), XmlTools.GetAttributeValue("encoding", node, "NotDefined")), BodyType)

      ' Parts
      For Each part In node.SelectNodes("Part")
        m_Parts.Add(New DeviceRestComponentRequestPartInfo(part))
      Next

      ' Parameters
      For Each parameter In node.SelectNodes("Parameter")
        Dim p_Name = XmlTools.GetAttributeValue("name", parameter, String.Empty)
        Dim p_Value = XmlTools.GetAttributeValue("value", parameter, String.Empty)

        ' Entries without a name are dropped, and assigning through Item lets a later duplicate
        ' name overwrite the earlier value instead of throwing.
        If Not String.IsNullOrEmpty(p_Name) Then
          m_Parameters.Item(p_Name) = p_Value
        End If
      Next

      ' Headers
      For Each header In node.SelectNodes("Header")
        Dim h_Name = XmlTools.GetAttributeValue("name", header, String.Empty)
        Dim h_Value = XmlTools.GetAttributeValue("value", header, String.Empty)

        ' Same rule as for parameters: headers without a name are skipped and the last duplicate
        ' wins.
        If Not String.IsNullOrEmpty(h_Name) Then
          m_Headers.Item(h_Name) = h_Value
        End If
      Next
    End Sub

    Private Const DefaultAPIVersion As String = "2"
    Private m_Name As String
    Private m_Method As Method
    Private m_Uri As String
    Private m_ApiVersion As UInteger
    Private m_Parts As New List(Of DeviceRestComponentRequestPartInfo)
    Private m_Parameters As New Dictionary(Of String, String)
    Private m_Headers As New Dictionary(Of String, String)
    Private m_Encoding As BodyType = BodyType.NotDefined

    Public ReadOnly Property Name As String
      Get
        Return m_Name
      End Get
    End Property

    Public ReadOnly Property Method As Method
      Get
        Return m_Method
      End Get
    End Property

    Public ReadOnly Property APIVersion As UInteger
      Get
        Return m_ApiVersion
      End Get
    End Property

    Public ReadOnly Property Uri As String
      Get
        Return m_Uri
      End Get
    End Property

    Public ReadOnly Property Encoding As BodyType
      Get
        Return m_Encoding
      End Get
    End Property

    Public ReadOnly Property Parts As List(Of DeviceRestComponentRequestPartInfo)
      Get
        Return m_Parts
      End Get
    End Property

    Public ReadOnly Property Parameters As Dictionary(Of String, String)
      Get
        Return m_Parameters
      End Get
    End Property

    Public ReadOnly Property Headers As Dictionary(Of String, String)
      Get
        Return m_Headers
      End Get
    End Property

    ''' <summary>
    ''' Joins the parameters as key=value pairs, starting with "?" and separating them with "&amp;".
    ''' For example, {id=4, mode=raw} gives "?id=4&amp;mode=raw". Keys and values are inserted
    ''' verbatim, and an empty dictionary gives an empty string, so GetCreationInfo can always
    ''' append the result.
    ''' </summary>
    Public Function GetQueryParametersString() As String
      Dim builder = New Text.StringBuilder()
      For Each entry In Me.m_Parameters
        If builder.Length = 0 Then
          builder.Append("?")
        Else
          builder.Append("&")
        End If

        builder.Append($"{entry.Key}={entry.Value}")
      Next

      Return builder.ToString()
    End Function

    ''' <summary>
    ''' Builds the unformatted request: the URI plus its query string, and a copied header
    ''' dictionary, so that edits to the result leave this template's Headers intact. The body is
    ''' chosen from Parts and Encoding.
    ''' </summary>
    Public Function GetCreationInfo() As GenericRequestCreationInfo
      Dim uri = Me.Uri & Me.GetQueryParametersString()
      Dim result = New GenericRequestCreationInfo(Me.Method, Me.APIVersion, uri)
      result.RequestName = Me.Name

      ' Headers
      result.Headers = New Dictionary(Of String, String)(Me.Headers)

      ' Body
      If Me.Parts.Count = 0 Then
        ' Without parts, a body with no content is created only when an encoding is set; with
        ' NotDefined this method assigns no body.
        If Me.Encoding <> BodyType.NotDefined Then
          result.Body = New SimpleBodyCreationInfo(Nothing, Me.Encoding)
        End If
      Else
        ' Each part gets a new BodyPartCreationInfo with no data, so the formatting overload can
        ' edit those parts without touching this template's Parts.
        Dim bodyCreationInfo = New MultiPartBodyCreationInfo()
        result.Body = bodyCreationInfo
        For Each part In Me.Parts
          bodyCreationInfo.Parts.Add(New BodyPartCreationInfo(part.Name, part.Filename, Nothing, part.ContentType, part.Encoding))
        Next
      End If

      Return result
    End Function

    ''' <summary>
    ''' Hands the provider's FormatParameters dictionary to the overload below.
    ''' </summary>
    Public Function GetCreationInfo(formatParameterProvider As IComponentFormatParameterProvider) As GenericRequestCreationInfo
      Return Me.GetCreationInfo(formatParameterProvider.FormatParameters)
    End Function

    ''' <summary>
    ''' Starts from the unformatted result, then rewrites the URI, the header names and values, and
    ''' the multipart fields with DeviceRestComponent.FormatParameters.
    ''' </summary>
    Public Function GetCreationInfo(params As Dictionary(Of String, ComponentFormatParameter)) As GenericRequestCreationInfo
      Dim result = Me.GetCreationInfo()

      ' Format uri
      Dim uri = DeviceRestComponent.FormatParameters(result.Uri, params)
      result.Uri = uri

      ' Format headers
      Dim headers = New Dictionary(Of String, String)
      ' Headers go into a new dictionary because formatting may change keys; if two keys format to
      ' the same text, the later one wins.
      For Each header In result.Headers
        Dim headerKey = DeviceRestComponent.FormatParameters(header.Key, params)
        Dim headerValue = DeviceRestComponent.FormatParameters(header.Value, params)
        headers(headerKey) = headerValue
      Next
      result.Headers = headers

      ' Format parts
      Dim multipartBodyCreationInfo = TryCast(result.Body, MultiPartBodyCreationInfo)
      ' Only multipart bodies carry text fields to format; a simple body, or no body, is left as
      ' built.
      If multipartBodyCreationInfo IsNot Nothing Then
        For Each part In multipartBodyCreationInfo.Parts
          part.Name = DeviceRestComponent.FormatParameters(part.Name, params)
          part.FileName = DeviceRestComponent.FormatParameters(part.FileName, params)
          part.ContentType = DeviceRestComponent.FormatParameters(part.ContentType, params)
        Next
      End If

      Return result
    End Function
  End Class
#End Region
End Namespace
