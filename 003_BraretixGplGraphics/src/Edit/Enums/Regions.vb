Namespace Edit.Enums
''' <summary>Different types of regions</summary>
Public Enum Regions
    ''' <summary>Input port</summary>
    InputPort

    ''' <summary>Output port</summary>
    OutputPort
    
    ''' <summary>Link input port</summary>
    LinkInputPort
    
    ''' <summary>Link output port</summary>
    LinkOutputPort
    
    ''' <summary>Link vertical</summary>
    LinkVertical
    
    ''' <summary>Link horizontal</summary>
    LinkHorizontal
    
    ''' <summary>Shape left handle</summary>
    ShapeLeftHandle
    
    ''' <summary>Shape right handle</summary>
    ShapeRightHandle
    
    ''' <summary>Shape body</summary>
    ShapeBody
End Enum
End Namespace
