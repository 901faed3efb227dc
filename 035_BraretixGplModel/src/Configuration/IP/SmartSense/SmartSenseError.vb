' Carries one SmartSense error as a message, a severity and an optional entity; all three are set
' only in the constructors and read back through read-only properties.
Imports Braretix.Gpl.Model.Compilation

Namespace Configuration.IP.SmartSense

#Region "SmartSenseError"
  ''' <summary>
  ''' Immutable after construction. EntityInError is Nothing when the error is not tied to an
  ''' entity.
  ''' </summary>
  Public Class SmartSenseError

#Region "Variables And Properties"

    Private m_Message As String

    Public ReadOnly Property Message As String
      Get
        Return m_Message
      End Get
    End Property

    Private m_Severity As ErrorSeverity

    Public ReadOnly Property Severity As ErrorSeverity
      Get
        Return m_Severity
      End Get
    End Property

    Private m_EntityInError As ISmartSenseEntity

    Public ReadOnly Property EntityInError As ISmartSenseEntity
      Get
        Return m_EntityInError
      End Get
    End Property

#End Region

#Region "Construction"

    ''' <summary>
    ''' Forwards to the three-argument constructor with Nothing as the entity, so every instance is
    ''' filled in one place.
    ''' </summary>
    Public Sub New(ByVal message As String, ByVal severity As ErrorSeverity)
      Me.New(message, severity, Nothing)
    End Sub

    ''' <summary>
    ''' Stores the arguments exactly as given, without checks, so a Nothing message is kept and
    ''' returned by Message.
    ''' </summary>
    Public Sub New(ByVal message As String, ByVal severity As ErrorSeverity, ByVal entityInError As ISmartSenseEntity)
      Me.m_Message = message
      Me.m_Severity = severity
      Me.m_EntityInError = entityInError
    End Sub

#End Region

  End Class
#End Region
End Namespace
