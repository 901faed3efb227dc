' Holds where a device sits in a network and which plugin works on it, and flattens those values
' into one space-separated ASCII context string. Fill the fields through the properties or the
' full constructor before calling GetContextString or GetContextBytes. GetContextBytes only
' encodes the text that GetContextString builds.
Imports System.Text


Namespace Lon.AX.Protocol.v2
Public Class DeviceContext

  ''' <summary>
  ''' Only the plugin name has this character replaced, so the plugin name can never add extra
  ''' separators to the context string.
  ''' </summary>
  Private Const Separator As String = " "
  Public Const DataVersionString As String = "207"

  Private m_NetworkName As String
  Private m_DeviceFolderPath As String
  Private m_DeviceName As String
  Private m_LonMarkObjectIndex As Integer
  Private m_PluginName As String

  Public Shared ReadOnly DataVersion As New Version(2, 7)

#Region "Properties"
  Public Property NetworkName As String
    Get
      Return m_NetworkName
    End Get
    Set(value As String)
      m_NetworkName = value
    End Set
  End Property

  Public Property DeviceFolderPath As String
    Get
      Return m_DeviceFolderPath
    End Get
    Set(value As String)
      m_DeviceFolderPath = value
    End Set
  End Property

  Public Property DeviceName As String
    Get
      Return m_DeviceName
    End Get
    Set(value As String)
      m_DeviceName = value
    End Set
  End Property

  Public Property LonMarkObjectIndex As Integer
    Get
      Return m_LonMarkObjectIndex
    End Get
    Set(value As Integer)
      m_LonMarkObjectIndex = value
    End Set
  End Property

  Public Property PluginName As String
    Get
      Return m_PluginName
    End Get
    Set(value As String)
      m_PluginName = value
    End Set
  End Property
#End Region


#Region "Constructor"
  Public Sub New()

  End Sub


  Public Sub New(networkName As String, deviceFolderPath As String, deviceName As String, lonMarkObjectIndex As Integer, pluginName As String)
    m_NetworkName = networkName
    m_DeviceFolderPath = deviceFolderPath
    m_DeviceName = deviceName
    m_LonMarkObjectIndex = lonMarkObjectIndex
    m_PluginName = pluginName
  End Sub
#End Region


#Region "Methods"
  ''' <summary>
  ''' Emits six fields in a fixed order: network, folder, device, object index, plugin, data
  ''' version. For example, "Net1", an empty folder, "Dev", 3 and "My Plugin" give "Net1 . Dev 3
  ''' My_Plugin 207".
  ''' </summary>
  Public Function GetContextString() As String

    Dim sb As New StringBuilder
    sb.Append(m_NetworkName)
    sb.Append(Separator)
    ' An empty or Nothing folder path becomes ".", so the folder position always holds a token.
    If String.IsNullOrEmpty(m_DeviceFolderPath) Then
      sb.Append(".")
    Else
      sb.Append(m_DeviceFolderPath)
    End If
    sb.Append(Separator)
    sb.Append(m_DeviceName)
    sb.Append(Separator)
    sb.Append(m_LonMarkObjectIndex)
    sb.Append(Separator)
    ' PluginName must not be Nothing here, because Replace is called on it directly.
    sb.Append(m_PluginName.Replace(Separator, "_"))
    sb.Append(Separator)
    sb.Append(DataVersionString)
    Return sb.ToString()
  End Function

  Public Function GetContextBytes() As Byte()
    ' Encoding.ASCII turns any character outside ASCII into '?'.
    Return Encoding.ASCII.GetBytes(GetContextString)
  End Function


#End Region

End Class
End Namespace
