' Pairs a Modbus device resource with one of its points. Code working through
' IResourceBasedContext can then reach the device, describe the pair and repoint the point's
' resource reference.
Imports Braretix.Gpl.Model.CodeLibrary

Namespace Configuration.IP

  ''' <summary>
  '''   Utility context class to allow manipulation of modbus point based customsnippetVars
  ''' </summary>
  ''' <remarks></remarks>
  Public Class IPModbusPointContext
    Implements IResourceBasedContext

#Region "Private members"

    Private m_Resource As IPModbusDeviceResource
    Private m_Point As IPModbusPoint

#End Region

#Region "Public properties"

    ''' <summary>
    ''' Interface member mapped to the typed Resource, so interface callers see the device as a
    ''' ResourceUsageInfo.
    ''' </summary>
    Private ReadOnly Property IResourceBasedContext_Resource() As ResourceUsageInfo Implements IResourceBasedContext.Resource
      Get
        Return Me.Resource
      End Get
    End Property

    Public ReadOnly Property Resource() As IPModbusDeviceResource
      Get
        Return m_Resource
      End Get
    End Property

    Public ReadOnly Property Point() As IPModbusPoint
      Get
        Return m_Point
      End Get
    End Property

#End Region

#Region "Public methods"

    Public Sub New(ByVal resource As IPModbusDeviceResource, ByVal point As IPModbusPoint)
      m_Resource = resource
      m_Point = point
    End Sub

    ''' <summary>
    ''' For example, a point named Temp on a device named Boiler gives 'Temp' point of modbus device
    ''' 'Boiler' followed by a trailing space.
    ''' </summary>
    Public Overrides Function ToString() As String
      Return String.Format("'{0}' point of modbus device '{1}' ", Point.Name.Value, Resource.Name)
    End Function

    ''' <summary>
    ''' Changes what the point's resource reference targets and saves that property at once; the
    ''' device resource is not saved here.
    ''' </summary>
    Public Sub ChangeResourceReference(ByVal res As ResourceUsageInfo)
      Point.ResourceReference.Value.SetResourceReference(res)
      Point.ResourceReference.Save()
    End Sub

#End Region

  End Class

End Namespace
