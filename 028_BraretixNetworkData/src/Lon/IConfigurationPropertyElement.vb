Imports Braretix.Network.Data.Lon.Drf

Namespace Lon
    ''' <summary>
    ''' Represents a part of a configuration property that can be found on different devices.
    ''' </summary>
    Public Interface IConfigurationPropertyElement
        Inherits ILonDataObject

#Region "Properties"
        ''' <summary>
        ''' Gets the index of the element in the parent property.
        ''' </summary>
        ReadOnly Property Index As Integer

        ''' <summary>
        ''' Gets the parent configuration property.
        ''' </summary>
        ReadOnly Property ConfigurationProperty As IConfigurationProperty
        ''' <summary>
        ''' Gets the optional property query used to find this element.
        ''' </summary>
        ReadOnly Property QueryPath As String
        ''' <summary>
        ''' Gets the memory offset of this element.
        ''' </summary>
        ReadOnly Property MemoryOffset As Integer

        ''' <summary>
        ''' Indicates whether the padding bytes of the element should be on the left or the right.
        ''' </summary>
        ReadOnly Property UseLeftBytePadding As Boolean

        ''' <summary>
        ''' Indicates the default value of this property element. This read-only value comes from
        ''' .def files and may be different from device to device.
        ''' </summary>
        ReadOnly Property DefaultValue As Byte()
#End Region

#Region "Methods"
        ''' <summary>
        ''' Resets the element value to its default factory value.
        ''' </summary>
        Sub ResetToDefaultValue()

        ''' <summary>
        ''' Refreshes the property element value from the device.
        ''' </summary>
        ''' <param name="forceReadFromDevice">Forces a re-read of the property element from the device.
        ''' This can be required for devices that support unsolicited-node-resp.
        ''' </param>
        Overloads Sub Refresh(forceReadFromDevice As Boolean)
#End Region

    End Interface
End Namespace
