Namespace Compilation.NeuronChip

    ''' <summary>
    '''   Represents the different way to reference memory.
    ''' </summary>
    Public Enum InstructionReferenceType

#Region "Absolute"

        ''' <summary>
        '''   Allows to address the memory slots of the device.
        ''' </summary>
        Address

#End Region

#Region "Paginated"

        ''' <summary>
        '''   Allows to address the memory slots of the device in an paginated way.
        ''' </summary>
        Page

#End Region

    End Enum

End Namespace
