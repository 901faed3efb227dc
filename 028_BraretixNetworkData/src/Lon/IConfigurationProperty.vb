Imports Braretix.Network.Data.Lon.Drf

Namespace Lon

    ''' <summary>
    ''' Represents a property that can be a node configuration property or 
    ''' a configuration network variable.
    ''' </summary>
    Public Interface IConfigurationProperty
        Inherits ILonDataObject

#Region "Properties"
        ReadOnly Property Elements As List(Of IConfigurationPropertyElement)
        ReadOnly Property TypeInherited As Boolean
        ReadOnly Property DefaultValue As Byte()
#End Region

#Region "Methods"
        ''' <summary>
        ''' Refreshes the property value from the device.
        ''' </summary>
        ''' <param name="forceReadFromDevice">For protocol where the refresh can happen
        ''' using unsolicited requests, setting this parameter to true will force
        ''' to read the value from the device.
        ''' </param>
        Overloads Sub Refresh(forceReadFromDevice As Boolean)
#End Region
    End Interface
End Namespace
