' Holds per-instance defaults for the NeuronChip platform: a program ID string for each ECP model,
' integer type indexes that callers can override, and a few fixed type indexes declared as
' constants. Every property is a plain wrapper over its backing field with no validation, so a
' setter accepts any value. GetPidList gathers the ten program IDs in a fixed order and leaves out
' any that are Nothing or empty. A caller can therefore drop a model from the list by clearing its
' property.
Namespace Platforms.NeuronChip
    Public Class NeuronChipPlatformInformation
        ''' <summary>
        ''' Does nothing; every default comes from the field initializers.
        ''' </summary>
        Public Sub New()

        End Sub

#Region " EcpDevice SCPTs "

        'ECP-103
        Private m_Ecp103Pid As String = "8000830501840423"

        ''' <summary>
        ''' Each default program ID is 16 hexadecimal characters. All ten share the same first 14
        ''' characters and differ only in the last two. The value is stored as given: Nothing or an
        ''' empty string removes the ECP-103 entry from GetPidList, and any other value is included.
        ''' </summary>
        Public Property Ecp103Pid As String
            Get
                Return m_Ecp103Pid
            End Get
            Set(value As String)
                m_Ecp103Pid = value
            End Set
        End Property


        'ECP-203
        Private m_Ecp203Pid As String = "8000830501840443"

        Public Property Ecp203Pid As String
            Get
                Return m_Ecp203Pid
            End Get
            Set(value As String)
                m_Ecp203Pid = value
            End Set
        End Property


        'ECP-300
        Private m_Ecp300Pid As String = "8000830501840460"

        Public Property Ecp300Pid As String
            Get
                Return m_Ecp300Pid
            End Get
            Set(value As String)
                m_Ecp300Pid = value
            End Set
        End Property

        'ECP-400
        Private m_Ecp400Pid As String = "8000830501840480"

        Public Property Ecp400Pid As String
            Get
                Return m_Ecp400Pid
            End Get
            Set(value As String)
                m_Ecp400Pid = value
            End Set
        End Property

        'ECP-403
        Private m_Ecp403Pid As String = "8000830501840483"

        Public Property Ecp403Pid As String
            Get
                Return m_Ecp403Pid
            End Get
            Set(value As String)
                m_Ecp403Pid = value
            End Set
        End Property

        'ECP-500
        Private m_Ecp500Pid As String = "80008305018404A0"

        Public Property Ecp500Pid As String
            Get
                Return m_Ecp500Pid
            End Get
            Set(value As String)
                m_Ecp500Pid = value
            End Set
        End Property


        'ECP-PTU
        Private m_EcpPTUPid As String = "80008305018404C0"

        Public Property EcpPTUPid As String
            Get
                Return m_EcpPTUPid
            End Get
            Set(value As String)
                m_EcpPTUPid = value
            End Set
        End Property


        'ECP-PTUA
        Private m_EcpPTUAPid As String = "80008305018404CA"

        Public Property EcpPTUAPid As String
            Get
                Return m_EcpPTUAPid
            End Get
            Set(value As String)
                m_EcpPTUAPid = value
            End Set
        End Property


        'ECP-VAV
        Private m_EcpVAVPid As String = "80008305018404EA"

        Public Property EcpVAVPid As String
            Get
                Return m_EcpVAVPid
            End Get
            Set(value As String)
                m_EcpVAVPid = value
            End Set
        End Property

        'ECP-VAVS
        Private m_EcpVAVSPid As String = "80008305018404F4"

        Public Property EcpVAVSPid As String
            Get
                Return m_EcpVAVSPid
            End Get
            Set(value As String)
                m_EcpVAVSPid = value
            End Set
        End Property

#End Region


        ''' <summary>
        ''' The type index defaults from here through ConstantEnum1to31TypeIndex apply to each new
        ''' instance until a caller replaces them. No range or uniqueness check is made when they
        ''' are set.
        ''' </summary>
        Private m_OutputSignalTypesTypeIndex As Integer = 60
        Public Property OutputSignalTypesTypeIndex As Integer
            Get
                Return m_OutputSignalTypesTypeIndex
            End Get
            Set(value As Integer)
                m_OutputSignalTypesTypeIndex = value
            End Set
        End Property

        Private m_DamperResponseTypeIndex As Integer = 38
        Public Property DamperResponseTypeIndex As Integer
            Get
                Return m_DamperResponseTypeIndex
            End Get
            Set(value As Integer)
                m_DamperResponseTypeIndex = value
            End Set
        End Property

        Private m_KFactorTypeIndex As Integer = 7
        Public Property KFactorTypeIndex As Integer
            Get
                Return m_KFactorTypeIndex
            End Get
            Set(value As Integer)
                m_KFactorTypeIndex = value
            End Set
        End Property

        Private m_ObjectOptionsTypeIndex As Integer = 68
        Public Property ObjectOptionsTypeIndex As Integer
            Get
                Return m_ObjectOptionsTypeIndex
            End Get
            Set(value As Integer)
                m_ObjectOptionsTypeIndex = value
            End Set
        End Property

        ''' <summary>
        ''' This value is written in hex: &amp;H4E84 is 20100 in decimal, far above the other
        ''' indexes in this class.
        ''' </summary>
        Private m_FreeProgLonMarkObjectTypeIndex As Integer = &H4E84
        Public Property FreeProgLonMarkObjectTypeIndex As Integer
            Get
                Return m_FreeProgLonMarkObjectTypeIndex
            End Get
            Set(value As Integer)
                m_FreeProgLonMarkObjectTypeIndex = value
            End Set
        End Property

        Private m_NodeObjectLonMarkObjectTypeIndex As Integer = 0
        Public Property NodeObjectLonMarkObjectTypeIndex As Integer
            Get
                Return m_NodeObjectLonMarkObjectTypeIndex
            End Get
            Set(value As Integer)
                m_NodeObjectLonMarkObjectTypeIndex = value
            End Set
        End Property


        ''' <summary>
        ''' The four ConstantNum indexes and ConstantEnum1to31TypeIndex default to the consecutive
        ''' values 2 to 6, in the order they are declared.
        ''' </summary>
        Private m_ConstantNum1to7TypeIndex As Integer = 2
        Public Property ConstantNum1to7TypeIndex As Integer
            Get
                Return m_ConstantNum1to7TypeIndex
            End Get
            Set(value As Integer)
                m_ConstantNum1to7TypeIndex = value
            End Set
        End Property

        Private m_ConstantNum8to14TypeIndex As Integer = 3
        Public Property ConstantNum8to14TypeIndex As Integer
            Get
                Return m_ConstantNum8to14TypeIndex
            End Get
            Set(value As Integer)
                m_ConstantNum8to14TypeIndex = value
            End Set
        End Property

        Private m_ConstantNum15to21TypeIndex As Integer = 4
        Public Property ConstantNum15to21TypeIndex As Integer
            Get
                Return m_ConstantNum15to21TypeIndex
            End Get
            Set(value As Integer)
                m_ConstantNum15to21TypeIndex = value
            End Set
        End Property

        Private m_ConstantNum22to28TypeIndex As Integer = 5
        Public Property ConstantNum22to28TypeIndex As Integer
            Get
                Return m_ConstantNum22to28TypeIndex
            End Get
            Set(value As Integer)
                m_ConstantNum22to28TypeIndex = value
            End Set
        End Property

        Private m_ConstantEnum1to31TypeIndex As Integer = 6
        Public Property ConstantEnum1to31TypeIndex As Integer
            Get
                Return m_ConstantEnum1to31TypeIndex
            End Get
            Set(value As Integer)
                m_ConstantEnum1to31TypeIndex = value
            End Set
        End Property

        ''' <summary>
        ''' Unlike the properties above, these are compile-time constants, shared by all instances
        ''' and read through the class name. Their values are copied into the callers that use them,
        ''' so changing one needs those callers rebuilt.
        ''' </summary>
        Public Const SCPTminSendTimeTypeIndex As Integer = 52
        Public Const SCPTmaxSendTimeTypeIndex As Integer = 49
        Public Const SCPTmaxRcvTimeTypeIndex As Integer = 48

        Public Const SCPTnomAirFlowTypeIndex As Integer = 57

        Public Const SCPTlocationTypeIndex As Integer = 17

        ''' <summary>
        ''' Builds a new list on each call, so callers can change it without affecting this object.
        ''' The order follows the declarations from ECP-103 to ECP-VAVS, and duplicates are kept:
        ''' setting Ecp203Pid to Ecp103Pid's value puts that string in the list twice.
        ''' </summary>
        Public Function GetPidList() As List(Of String)
            Dim result As New List(Of String)

            ' Reads the backing fields directly, which gives the same values the properties
            ' return.
            AddPidToList(m_Ecp103Pid, result)
            AddPidToList(m_Ecp203Pid, result)
            AddPidToList(m_Ecp300Pid, result)
            AddPidToList(m_Ecp400Pid, result)
            AddPidToList(m_Ecp403Pid, result)
            AddPidToList(m_Ecp500Pid, result)
            AddPidToList(m_EcpPTUPid, result)
            AddPidToList(m_EcpPTUAPid, result)
            AddPidToList(m_EcpVAVPid, result)
            AddPidToList(m_EcpVAVSPid, result)

            ' With all defaults in place the list holds ten entries, and each cleared property
            ' lowers that count by one.
            Return result
        End Function

        ''' <summary>
        ''' String.IsNullOrEmpty skips only Nothing and ""; a value of " " still passes and is
        ''' added.
        ''' </summary>
        Private Sub AddPidToList(pid As String, list As List(Of String))
            If Not String.IsNullOrEmpty(pid) Then
                list.Add(pid)
            End If
        End Sub
    End Class
End Namespace
