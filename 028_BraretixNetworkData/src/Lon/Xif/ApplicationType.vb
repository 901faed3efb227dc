Imports Braretix.Shared.v1

Namespace Lon.Xif
''' <summary>
''' Types of applications and the header information in the XIF that describes the application. 
''' </summary>
''' <remarks></remarks>
Public Enum ApplicationType
    ''' <summary>
    ''' Unknown.
    ''' </summary>
    <DisplayName(ApplicationType.Unknown, "Unknown")>
    Unknown = 0

    ''' <summary>
    ''' MIP applications that do not specify the network communication parameters in the resource files. 
    ''' </summary>
    <DisplayName(ApplicationType.MipApplication, "MIP Application")>
    MipApplication
    ''' <summary>
    ''' The self-identification data in the Neuron chip or smart transceiver specifies the network communication parameters. These devices do not use resource files. ES identification data does not specify network communication parameters. Note: For backward compatibility with an obsolete tool, some Host Applications hosted on Neuron processors or smart transceivers may store a long identification and self documentation string containing the string "TYPE=R", and an XIF file that is not bound to the self-identification data, enabling the obsolete tool to display the device resource files. In this case, the XIF file is used at tool design time only, and is not required at run time. Tools that recognize the TYPE=R string must ignore the self-identification data and use the XIF information as though it were a Network Processor device. In addition, the XIF files must comply with the restriction described in Device Resource Files.
    ''' </summary>
    <DisplayName(ApplicationType.NeuronChipOrSmartTransceiverHostedApplication, "Neuron Chip Or Smart Transceiver Hosted Application")>
    NeuronChipOrSmartTransceiverHostedApplication
    ''' <summary>
    ''' Applications specify the main processor, e.g. microcontroller or PC, and a network interface, LCA or EIA-709 ES driver file, is selected by the programmer because the device houses several different network transceivers to construct a specific deployment. This application type allows selection of one of up to 16 channels from a channel file, specifying a particular network interface hardware.
    ''' </summary>
    <DisplayName(ApplicationType.HostApplicationWithHostSelection, "HostApplicationWithHostSelection")>
    HostApplicationWithHostSelection
    ''' <summary>
    ''' A (normal sized) MIP or host application without a main processor name, specifying either a driver file or a channel file for user determination of network interface that will be used, where the master device involved is compliant with LonMark standards and network variable selectors may be 62 0r less AND network management server generated alias network variable indexes may be 62 or less.
    ''' </summary>
    <DisplayName(ApplicationType.HostApplicationWithNetworkInterfaceSelection62_62, "Host Application With Network Interface Selection: 62 nvs 62 aliases")>
    HostApplicationWithNetworkInterfaceSelection62_62
    ''' <summary>
    ''' Reserved.
    ''' </summary>
    <DisplayName(ApplicationType.Reserved, "Reserved")>
    Reserved
    ''' <summary>
    ''' A (normal sized) MIP or host application without a main processor name, specifying either a driver file or a channel file for user determination of network interface that will be used, where the master device involved is capable of nonstandard network variable selectors to greater than 62 AND/OR the network management server generates alias network variable indexes that exceed 62.
    ''' </summary>
    <DisplayName(ApplicationType.HostApplicationWithNetworkInterfaceSelection254_127, "Host Application With Network Interface Selection: 254 nvs 127 aliases")>
    HostApplicationWithNetworkInterfaceSelection254_127
    ''' <summary>
    ''' Neuron hosted application. The NDLCR prototype on the Neuron processor must be the same as the one specified in the XIF that included the network variable. The NodeBuilder resource editor supports only this application image type in NXE files. 
    ''' </summary>
    <DisplayName(ApplicationType.NeuronHostedApplication, "Neuron Hosted Application")>
    NeuronHostedApplication
End Enum
End Namespace
