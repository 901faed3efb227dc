''' ============================================================
''' <summary>
''' Provides informaiton about device template components, which
''' are compiled with board resources
''' </summary>
''' ============================================================
Public Interface IDeviceTemplateComponent
    ''' ----------------------------------------------------------------------
    ''' <summary>
    ''' Gets the shape type name
    ''' </summary>
    ''' ----------------------------------------------------------------------
    ReadOnly Property Name() As String

    ''' ----------------------------------------------------------------------
    ''' <summary>
    ''' Gets device resource name associated to this component
    ''' </summary>
    ''' ----------------------------------------------------------------------
    ReadOnly Property DeviceResourceName() As String

    ''' ----------------------------------------------------------------------
    ''' <summary>
    ''' Gets the minimum index to scan for quantity
    ''' </summary>
    ''' ------------------------------------------------------------
    ReadOnly Property MinimumIndex() As Integer

    ''' ----------------------------------------------------------------------
    ''' <summary>
    ''' Gets the maximum component quantity available for the targeted device
    ''' </summary>
    ''' ----------------------------------------------------------------------
    ReadOnly Property MaximumQuantity() As Integer

    ''' ----------------------------------------------------------------------
    ''' <summary>
    ''' Gets the an quantity value specitfying user block can hold an
    ''' unlimited number of components
    ''' </summary>
    ''' ------------------------------------------------------------
    ReadOnly Property UnlimitedQuantity() As Integer
End Interface
