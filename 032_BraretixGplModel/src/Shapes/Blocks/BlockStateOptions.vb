Namespace Shapes.Blocks
  ''' <summary>
  ''' Describes the list of global block state options
  ''' </summary>
  <Flags()> Public Enum BlockStateOptions
    None = 0
    Links = 1
    Formats = 2
    Visibility = 4
    Collapsibility = 8
    Resource = 16
    PageSetup = 32
    ''' <summary>
    ''' The block's place on its page. BlockState keeps no place, so restoring with this option alone changes nothing.
    ''' </summary>
    Position = 64
    ''' <summary>
    ''' Options the SmartSense module names. No file settles their values: they take the next bits.
    ''' </summary>
    Properties = 128
    DefaultValues = 256
    PortVisibility = 512
    PortProgramOnly = 1024
    ''' <summary>
    ''' All = 1 + 2 + 4 + 8 + 32 = 47; Resource (16) is not included, so All does not select it.
    ''' </summary>
    All = (Links + Formats + Visibility + Collapsibility + PageSetup)
    ''' <summary>
    ''' Options the M-Bus device block names. No file settles their values: the next free bits.
    ''' </summary>
    InputsOutputs = 2048
    BarSegments = 4096
    ''' <summary>
    ''' Options the EnOcean device block names. No file settles their values: the next free bits.
    ''' </summary>
    AnnotationText = 8192
    Port = 16384
    Geometry = 32768
    Text = 65536
  End Enum
End Namespace
