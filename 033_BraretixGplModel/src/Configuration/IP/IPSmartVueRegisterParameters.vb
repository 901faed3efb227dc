' Implements the register-parameter contract from Common with three independent properties, each
' backed by its own private field, so a read returns whatever was last written and no property
' affects another.
Namespace Configuration.IP
    ''' <summary>
    ''' Plain value holder. Type, Parameters and DefaultValue are stored exactly as assigned, with
    ''' no range checks.
    ''' </summary>
    Public Class IPSmartVueRegisterParameters
        Implements Common.ISmartVueRegisterParameters

        ''' <summary>
        ''' Until Type is set, this holds the enum's underlying zero value, which need not be a
        ''' named member.
        ''' </summary>
        Private m_Type As Common.SmartVueRegisterType
        ''' <summary>
        ''' Parameters and DefaultValue likewise start at 0 and 0.0 when never assigned.
        ''' </summary>
        Private m_Parameters As Integer
        Private m_DefaultValue As Double

        Public Property Type As Common.SmartVueRegisterType Implements Common.ISmartVueRegisterParameters.Type
            Get
                Return m_Type
            End Get
            Set(value As Common.SmartVueRegisterType)
                m_Type = value
            End Set
        End Property


        Public Property Parameters As Integer Implements Common.ISmartVueRegisterParameters.Parameters
            Get
                Return m_Parameters
            End Get
            Set(value As Integer)
                m_Parameters = value
            End Set
        End Property


        ''' <summary>
        ''' A Double also admits NaN and the infinities, which pass through unchanged.
        ''' </summary>
        Public Property DefaultValue As Double Implements Common.ISmartVueRegisterParameters.DefaultValue
            Get
                Return m_DefaultValue
            End Get
            Set(value As Double)
                m_DefaultValue = value
            End Set
        End Property
    End Class

End Namespace
