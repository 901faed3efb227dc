Namespace Compilation.NeuronChip

    ''' <summary>
    '''   Represents memory elements of the Neuron devices.
    ''' </summary>
    Public Enum MemoryDevice

#Region "Input Network Variables"

        ''' <summary>
        '''   Input Network Variable
        ''' </summary>
        NetworkVariableInput = 0

#End Region

#Region "Output Network Variables"

        ''' <summary>
        '''   Output Network Variable
        ''' </summary>
        NetworkVariableOutput = 1

#End Region

#Region "Global Variables"

        ''' <summary>
        '''   Analog Variable
        ''' </summary>
        AnalogVariable = 2

        ''' <summary>
        '''   Enum Variable
        '''   Attention - in the documentation this is inversed to Input / Output Enum Constants !
        ''' </summary>
        EnumerationVariable = 3

#End Region

#Region "Hardware Inputs"

        ''' <summary>
        '''   Represents Hardware Inputs.
        ''' </summary>
        HardwareInput = 4

        ''' <summary>
        '''   Used for Hardware Inputs configured as "CUT-OFF SWITCH". Second State. "Enum"
        ''' </summary>
        HardwareInputSecondState = 5
#End Region

#Region "Rf Smrt Inputs"

        ''' <summary>
        '''   Represents Rf Smrt Inputs.
        ''' </summary>
        RfSmrtInput = 6

        ''' <summary>
        '''   Used for Rf Smrt Inputs configured as "CUT-OFF SWITCH". Second State. "Enum"
        ''' </summary>
        RfSmrtInputSecondState = 7
#End Region

#Region "Hardware Outputs"

        ''' <summary>
        '''   Represents Relay Outputs.
        ''' </summary>
        HardwareOutput = 8

#End Region

#Region "Enum and Value Constants"

        ''' <summary>
        '''   Analog Constant
        ''' </summary>
        GlobalAnalogConstant = 15

        ''' <summary>
        '''   Enumeration Constant
        ''' </summary>
        GlobalEnumerationConstant = 16

#End Region

#Region "Configuration variables of Internal Timer Application"

        ''' <summary>
        '''   Time / Second Part
        ''' </summary>
        Timer = 11

        ''' <summary>
        ''' PidOutput and PidInput share 12, so a value of 12 converts back to only one of the two
        ''' names, and the number alone cannot tell them apart.
        ''' </summary>
        PidOutput = 12

        ''' <summary>
        ''' PidLowValue and PidHiValue share 13 in the same way.
        ''' </summary>
        PidLowValue = 13

#End Region

#Region ""

        ''' <summary>
        '''   CV
        ''' </summary>
        PidInput = 12

        PidHiValue = 13
        ''' <summary>
        ''' Codes 0 to 8 and 11 to 16 are taken, so 9 and 10 are the only unused values below 17.
        ''' </summary>
        InternalTimer = 14


#End Region
    End Enum
End Namespace
