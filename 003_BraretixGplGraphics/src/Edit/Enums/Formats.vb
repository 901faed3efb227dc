Namespace Edit.Enums
''' <summary>Formats of shape parts</summary>
Public Enum Formats
    ''' <summary>Header</summary>
    Header = 0
    ''' <summary>Single field</summary>
    SingleField = 1
    ''' <summary>Input port</summary>
    InputPort = 2
    ''' <summary>Output port</summary>
    OutputPort = 3
End Enum
End Namespace
