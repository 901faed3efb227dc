''' <summary>
''' Bit flags that name device and network attributes for a tree build. Each flag except None and
''' All has its own bit and carries a short code in its Description attribute. All is &amp;HFFF, so
''' it covers only the twelve flags from Name (&amp;H1) through IsBcpDevice (&amp;H800). The flags
''' from ProgramId (&amp;H1000) up to NetworkInterfaceName (&amp;H40000) have to be added with Or.
''' For example, Name Or Handle is 3, and All Or ProgramId is &amp;H1FFF.
''' </summary>
<Flags>
Public Enum NetworkTreeBuildOptions

    None = &H0

    <System.ComponentModel.Description("n")>
    Name = &H1

    <System.ComponentModel.Description("h")>
    Handle = &H2

    <System.ComponentModel.Description("s")>
    DeviceState = &H4

    <System.ComponentModel.Description("did")>
    DeviceInstance = &H8

    <System.ComponentModel.Description("bnet")>
    NetworkNumber = &H10

    <System.ComponentModel.Description("bnets")>
    LocalDeviceNetworkNumbers = &H20

    <System.ComponentModel.Description("mac")>
    MacAddress = &H40

    <System.ComponentModel.Description("macs")>
    LocalDeviceMacAddresses = &H80

    <System.ComponentModel.Description("mtyp")>
    ModelType = &H100

    <System.ComponentModel.Description("ldid")>
    LocalDeviceId = &H200

    <System.ComponentModel.Description("vid")>
    VendorId = &H400

    <System.ComponentModel.Description("bcp")>
    IsBcpDevice = &H800

    ' LON device and network attributes of the tree.
    <System.ComponentModel.Description("pid")>
    ProgramId = &H1000

    <System.ComponentModel.Description("nid")>
    NeuronId = &H2000

    <System.ComponentModel.Description("com")>
    Commissionned = &H4000

    <System.ComponentModel.Description("sub")>
    LonworksSubnetId = &H8000

    <System.ComponentModel.Description("node")>
    LonworksNodeId = &H10000

    <System.ComponentModel.Description("lmos")>
    LonMarkObjectCount = &H20000

    <System.ComponentModel.Description("ni")>
    NetworkInterfaceName = &H40000

    All = &HFFF

End Enum
