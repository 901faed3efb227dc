' Describes one input of a wireless module: a name, an input type, and either its own wireless
' input resource or a link to another input it is glued to. An input with a LinkedInput needs no
' resource of its own, as RequiresResource reports. InputIndex resolves through that link: the own
' resource's index first, else the linked input's index, else 0. The parameterless constructor
' leaves every field unset.
Namespace Configuration.NeuronChip
    Public Class WirelessInputInfo

#Region " Constructors "
        Public Sub New()

        End Sub

        Public Sub New(ByVal inputName As String, ByVal inputType As WirelessModuleInputType)
            m_InputName = inputName
            m_InputType = inputType
        End Sub

#End Region

#Region " Properties "
        Public Property InputName As String
            Get
                Return m_InputName
            End Get
            Set(value As String)
                m_InputName = value
            End Set
        End Property

        Public ReadOnly Property InputIndex As Integer
            Get
                ' Example: input A has no resource and is linked to B, whose resource has Index 3,
                ' so A reports 3; a cycle of links with no resource anywhere recurses until the
                ' stack overflows.
                Return If(m_Resource IsNot Nothing, m_Resource.Index, If(m_LinkedInput IsNot Nothing,
                                                                     m_LinkedInput.InputIndex, 0))
            End Get
        End Property

        Public Property InputType As WirelessModuleInputType
            Get
                Return m_InputType
            End Get
            Set(value As WirelessModuleInputType)
                m_InputType = value
            End Set
        End Property

        Public Property Resource As NeuronChipWirelessInputResource
            Get
                Return m_Resource
            End Get
            Set(value As NeuronChipWirelessInputResource)
                ' Setting a resource does not clear LinkedInput, and an own resource takes
                ' precedence in InputIndex.
                m_Resource = value
            End Set
        End Property

        ''' <summary>
        ''' The input to which this input is glued
        ''' </summary>
        Public Property LinkedInput As WirelessInputInfo
            Get
                Return m_LinkedInput
            End Get
            Set(value As WirelessInputInfo)
                m_LinkedInput = value
            End Set
        End Property

        Public ReadOnly Property RequiresResource As Boolean
            Get
                ' Depends only on the link, so an input that has both a link and a resource still
                ' reports False.
                Return LinkedInput Is Nothing
            End Get
        End Property
#End Region

#Region "Private Data Members "
        Private m_InputName As String
        Private m_InputType As WirelessModuleInputType
        Private m_Resource As NeuronChipWirelessInputResource
        Private m_LinkedInput As WirelessInputInfo
#End Region

    End Class

End Namespace
