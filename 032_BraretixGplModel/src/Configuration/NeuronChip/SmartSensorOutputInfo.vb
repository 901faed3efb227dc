Namespace Configuration.NeuronChip
    ''' <summary>
    ''' Describes one smart sensor output. Its index comes from Resource, or else from the output it
    ''' is linked to.
    ''' </summary>
    Public Class SmartSensorOutputInfo
        Private m_OutputName As String ' ex. return air temperature
        ''' <summary>
        ''' ex. return air temperature
        ''' </summary>
        Public Property OutputName() As String
            Get
                Return Me.m_OutputName
            End Get
            Set(ByVal value As String)
                Me.m_OutputName = value
            End Set
        End Property

        ''' <summary>
        ''' 	e.g. 0 , 1
        ''' </summary>
        Public ReadOnly Property OutputIndex() As Integer
            Get
                ' Resource wins over LinkedOutput. With neither set the result is 0, which cannot
                ' be told apart from a real index 0.
                If Me.m_Resource IsNot Nothing Then
                    Return Me.m_Resource.Index
                Else
                    If Me.m_LinkedInput IsNot Nothing Then
                        ' Follows the link chain recursively, so linked outputs must not form a
                        ' loop.
                        Return Me.m_LinkedInput.OutputIndex
                    End If
                End If
                Return 0
            End Get
        End Property

        Private m_OutputType As SmartSensorOutputType ' ex. analog, digital, setpoint
        ''' <summary>
        ''' ex. analog, digital, setpoint
        ''' </summary>
        Public Property OutputType() As SmartSensorOutputType
            Get
                Return Me.m_OutputType
            End Get
            Set(ByVal value As SmartSensorOutputType)
                Me.m_OutputType = value
            End Set
        End Property
        Private m_Resource As NeuronChipSmartSensorOutputResource
        ''' <summary>
        ''' set only if the value is written in an output resource, ex. nciWiSpaceTempWrite
        ''' </summary>
        Public Property Resource() As NeuronChipSmartSensorOutputResource
            Get
                Return Me.m_Resource
            End Get
            Set(ByVal value As NeuronChipSmartSensorOutputResource)
                Me.m_Resource = value
            End Set
        End Property
        ''' <summary>
        ''' Backs LinkedOutput despite its name.
        ''' </summary>
        Private m_LinkedInput As SmartSensorOutputInfo
        ''' <summary>
        ''' set only if the output is in fact a platform input, i.e. linked output
        ''' </summary>
        Public Property LinkedOutput() As SmartSensorOutputInfo
            Get
                Return Me.m_LinkedInput
            End Get
            Set(ByVal value As SmartSensorOutputInfo)
                Me.m_LinkedInput = value
            End Set
        End Property
        ''' <summary>
        ''' true if a resource is needed, false if cannot use a resource (platform input, linked output...) 
        ''' </summary>
        Public ReadOnly Property RequiresResource() As Boolean
            Get
                ' Depends only on LinkedOutput, so an unlinked output reports True whether or not
                ' Resource is already set.
                Return Me.LinkedOutput Is Nothing
            End Get
        End Property

        ''' <summary>
        ''' Leaves OutputName Nothing and OutputType at its default value.
        ''' </summary>
        Public Sub New()

        End Sub
        Public Sub New(ByVal outputName As String, ByVal outputType As SmartSensorOutputType)
            Me.m_OutputName = outputName
            Me.m_OutputType = outputType
        End Sub
    End Class

End Namespace
