' Gives each protocol processor model a numeric code in groups anchored at 0, 8, 32 and 128.
' Members after an anchor take successive values, and each DisplayName gives the text shown for
' that model.
Option Strict On
Option Explicit On


Imports Braretix.Shared.Data.Attributes

Namespace Lon.Xif

    Public Enum ProtocolProcessorModel

        <DisplayName(ProtocolProcessorModel.Neuron3150ChipOrFT3150SmartTransceiver, "Neuron 3150 Chip or FT 3150 Smart Transceiver")>
        Neuron3150ChipOrFT3150SmartTransceiver = 0

        ''' <summary>
        ''' Takes code 1, following the anchor of 0.
        ''' </summary>
        <DisplayName(ProtocolProcessorModel.PL3150SmartTransceiver, "PL 3150 Smart Transceiver")>
        PL3150SmartTransceiver

        ''' <summary>
        ''' Explicit 8 restarts numbering, so the nine members below take 9 through 17; inserting
        ''' one here shifts every later code in this group.
        ''' </summary>
        <DisplayName(ProtocolProcessorModel.Neuron3120Chip, "Neuron 3120 Chip")>
        Neuron3120Chip = 8

        <DisplayName(ProtocolProcessorModel.Neuron3120E1Chip, "Neuron 3120E1 Chip")>
        Neuron3120E1Chip

        <DisplayName(ProtocolProcessorModel.Neuron3120E2Chip, "Neuron 3120E2 Chip")>
        Neuron3120E2Chip

        <DisplayName(ProtocolProcessorModel.Neuron3120E3Chip, "Neuron 3120E3 Chip")>
        Neuron3120E3Chip

        <DisplayName(ProtocolProcessorModel.Neuron3120A20Chip, "Neuron 3120A20 Chip")>
        Neuron3120A20Chip

        <DisplayName(ProtocolProcessorModel.Neuron3120E5Chip, "Neuron 3120E5 Chip")>
        Neuron3120E5Chip

        <DisplayName(ProtocolProcessorModel.NeuronCY3120E4ChipOrFT3120SmartTransceiver, "Neuron CY3120E4 Chip or FT 3120 Smart Transceiver")>
        NeuronCY3120E4ChipOrFT3120SmartTransceiver

        <DisplayName(ProtocolProcessorModel.PL3120SmartTransceiver, "PL 3120 Smart Transceiver")>
        PL3120SmartTransceiver

        <DisplayName(ProtocolProcessorModel.NeuronCY7C53120L8Chip, "Neuron CY7C53120L8 Chip")>
        NeuronCY7C53120L8Chip

        <DisplayName(ProtocolProcessorModel.PL3170SmartTransceiver, "PL 3170 Smart Transceiver")>
        PL3170SmartTransceiver

        ''' <summary>
        ''' Code 32. The DisplayName text, not the member name, is what is shown, and
        ''' NeuronProcessorParameters uses this member as its default model.
        ''' </summary>
        <DisplayName(ProtocolProcessorModel.Item10MHz, "FT 5000 Smart Transceiver")>
        Item10MHz = 32

        ''' <summary>
        ''' Takes code 33.
        ''' </summary>
        <DisplayName(ProtocolProcessorModel.Neuron5000Chip, "Neuron 5000 Chip")>
        Neuron5000Chip

        ''' <summary>
        ''' Code 128 stands apart from every chip code above, for a processor that is neither a
        ''' Neuron chip nor a smart transceiver.
        ''' </summary>
        <DisplayName(ProtocolProcessorModel.NonNeuronChipNorSmartTransceiver, "Not a Neuron Chip or Smart Transceiver")>
        NonNeuronChipNorSmartTransceiver = 128

    End Enum

End Namespace
