Imports System.Reflection
Imports System.Xml
Imports Braretix.Gpl.Info
Imports Braretix.Gpl.Model.Platforms
Imports Braretix.Shared.Runtime
Imports Braretix.Shared.Collections
Imports Braretix.Shared.Xml

Namespace Configuration.Common
  ''' <summary>
  ''' Shared registry of module definitions, loaded once from the configured file on first use.
  ''' </summary>
  Public Class GenericExtensionManager

#Region "Attributes"

    Public Shared ReadOnly Property GenericExtensions As PowerList(Of GenericExtensionInfo)
    Public Shared ReadOnly Property FileVersion As Version

#End Region

#Region "Constructors"

    Shared Sub New()
      _GenericExtensions = New PowerList(Of GenericExtensionInfo)
      ReadGenericExtensionDefinition(GeneralSettings.GenericExtensionsFilePath)
    End Sub

    Private Sub New()
    End Sub

    Private Shared Sub ReadGenericExtensionDefinition(filePath As String)
      ' Any failure is logged and loading stops. This covers a missing file, malformed XML, a bad
      ' id or a bad attribute. Modules added before the failure stay, and the list may be empty.
      ' Catching here also keeps the exception from escaping the shared constructor and making the
      ' type unusable.
      Try
        Dim xmlDoc As XmlDocument = New XmlDocument()
        xmlDoc.[Load](filePath)
        ' A missing fileVersion gives 0.0.0. FileVersion stays Nothing if loading fails before
        ' this line.
        _FileVersion = New Version(XmlTools.GetAttributeValue("fileVersion", xmlDoc.SelectSingleNode("GenericExtensions"), "0.0.0"))
        For Each extensionNode As XmlNode In xmlDoc.SelectNodes("GenericExtensions/GenericExtension")
          Dim extensionInfo = New GenericExtensionInfo(extensionNode)
          ' Modules whose resolved name is empty are never added, so no lookup can return them.
          If extensionInfo.IsSupported Then _GenericExtensions.Add(extensionInfo)
        Next
      Catch ex As Exception
        ErrorManager.LogError(ex)
      End Try
    End Sub

#End Region


#Region "Methods"

    ''' <summary>
    ''' Linear search over the modules. With duplicate ids the first one in the file wins. Returns
    ''' Nothing if the id is unknown.
    ''' </summary>
    Public Shared Function GetGenericExtensionInfo(moduleIdentifier As Integer) As GenericExtensionInfo
      For Each mod0 In GenericExtensions
        If mod0.ExtensionId = moduleIdentifier Then Return mod0
      Next
      Return Nothing

    End Function

    ''' <summary>
    ''' Returns the extended module Id using its name
    ''' </summary>
    ''' <param name="name">The generic extension name.</param>
    ''' <returns>The extension Id</returns>
    Public Shared Function GetGenericExtensionId(name As String) As Integer
      Dim extensionId As Integer = -1
      For Each mod0 In GenericExtensions
        ' Ordinal, case-sensitive comparison, unlike GetSupportedGenericExtensions. Returns -1
        ' when no module has this name.
        If mod0.Name.Equals(name) Then
          extensionId = mod0.ExtensionId
          Exit For
        End If
      Next

      Return extensionId
    End Function

    ''' <summary>
    ''' Returns all generic extensions supported by a platform and a board extension.
    ''' </summary>
    ''' <param name="platform">The platform.</param>
    ''' <param name="supportedDeviceExtensionNames"></param>
    ''' <returns>The list of generic extensions</returns>
    Public Shared Function GetSupportedGenericExtensions(platform As Platform, supportedDeviceExtensionNames As List(Of String)) As List(Of GenericExtensionInfo)
      ' Names are compared case-insensitively with the invariant culture. The result is a new
      ' list, so changing it does not affect the registry.
      Return GenericExtensions.ToList().FindAll(Function(extension) supportedDeviceExtensionNames.Contains(extension.Name, StringComparer.InvariantCultureIgnoreCase))
    End Function

    ''' <summary>
    ''' Returns the extension register data info.
    ''' </summary>
    ''' <param name="moduleIdentifier">The module identifier.</param>
    ''' <param name="registerName">Name of the property.</param>
    ''' <param name="registerReadWrite">if set to <c>true</c> [property read Write].</param>
    ''' <returns>The generic extension property</returns>
    Public Shared Function GetGenericExtensionRegisterInfo(moduleIdentifier As Integer, registerName As String, registerReadWrite As Boolean) As GenericExtensionRegisterInfo
      Dim mod0 = GetGenericExtensionInfo(moduleIdentifier)
      ' Both the exact, case-sensitive name and the readWrite flag must match. The same name can
      ' therefore exist once as a read register and once as a write register.
      If mod0 IsNot Nothing Then Return mod0.GenericExtensionRegisterDataInfos.FirstOrDefault(Function(r) String.Equals(r.Name, registerName, StringComparison.InvariantCulture) AndAlso r.ReadWrite = registerReadWrite)

      Return Nothing

    End Function


    ''' <summary>
    ''' Returns the generic extension bit field info.
    ''' </summary>
    ''' <param name="moduleIdentifier"></param>
    ''' <param name="bitFieldName">Name of the bit field name.</param>
    ''' <param name="registerReadWrite">if set to <c>true</c> [register read write].</param>
    ''' <returns>The generic extension bit field info</returns>
    Public Shared Function GetGenericExtensionBitFieldInfo(moduleIdentifier As Integer, bitFieldName As String, registerReadWrite As Boolean) As GenericExtensionBitfieldInfo
      Dim mod0 = GetGenericExtensionInfo(moduleIdentifier)
      If mod0 IsNot Nothing Then
        ' Only Bit and Update registers carry bitfields. The first bitfield with that name, in
        ' register order, is returned.
        For Each registerDataInfo In From r In mod0.GenericExtensionRegisterDataInfos Where (r.DataType = GenericExtensionRegisterDataType.Bit OrElse r.DataType = GenericExtensionRegisterDataType.Update) AndAlso r.ReadWrite = registerReadWrite
          For Each genExtInfo In registerDataInfo.Bitfields.Where(Function(b) String.Equals(b.Name, bitFieldName, StringComparison.InvariantCulture))
            Return genExtInfo
          Next
        Next
      End If
      Return Nothing
    End Function


#End Region

  End Class
End Namespace
