' Holds the key, caption text and click handler for one custom button as a plain mutable data
' holder. Values come either from the three-argument constructor or from the properties after the
' parameterless one.
Namespace UIPlatforms.ResourceViewers

    Public Class CustomButtonInfo

        Private m_ButtonKey As String

        Private m_ButtonText As String

        ''' <summary>
        ''' Nothing here invokes this handler. It stays Nothing after the parameterless constructor
        ''' unless the Callback property is set.
        ''' </summary>
        Private m_Callback As EventHandler

        Public Property ButtonKey As String
            Get
                Return Me.m_ButtonKey
            End Get
            Set(value As String)
                Me.m_ButtonKey = value
            End Set
        End Property

        Public Property ButtonText As String
            Get
                Return Me.m_ButtonText
            End Get
            Set(value As String)
                Me.m_ButtonText = value
            End Set
        End Property

        Public Property Callback As EventHandler
            Get
                Return Me.m_Callback
            End Get
            Set(value As EventHandler)
                Me.m_Callback = value
            End Set
        End Property

        ''' <summary>
        ''' constructor
        ''' </summary>
        Public Sub New()

        End Sub

        ''' <summary>
        ''' constructor
        ''' </summary>
        Public Sub New(buttonKey As String, buttonText As String, callback As EventHandler)
            ' Fields are assigned directly, so no validation runs and Nothing is accepted for any
            ' argument.
            Me.m_ButtonKey = buttonKey

            Me.m_ButtonText = buttonText

            Me.m_Callback = callback
        End Sub

    End Class

End Namespace
