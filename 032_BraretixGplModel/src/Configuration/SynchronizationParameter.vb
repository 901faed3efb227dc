' Describes a named synchronization setting: its display text, value, effective flag, direction,
' options and expected value type. ParameterChanged is raised only when Value or Effective
' actually changes; Direction, Options and ValueType change without an event. GetEffectiveValue
' returns the value when the parameter is effective and the caller's fallback otherwise. The
' collection looks parameters up by name, ignoring case.
Namespace Configuration
  Public Class SynchronizationParameterCollection
    Inherits List(Of SynchronizationParameter)

    ''' <summary>
    ''' Invariant-culture, case-insensitive match; the first one wins, so later duplicates are
    ''' unreachable, and no match gives Nothing.
    ''' </summary>
    Default Overloads ReadOnly Property Item(ByVal name As String) As SynchronizationParameter
      Get
        For Each p As SynchronizationParameter In Me
          If String.Equals(p.Name, name, StringComparison.InvariantCultureIgnoreCase) Then
            Return p
          End If
        Next
        Return Nothing
      End Get
    End Property

  End Class

  Public Class SynchronizationParameter
    Public Sub New(ByVal name As String, ByVal displayText As String)
      ' Leaves the value as Nothing and Options as None.
      Me.New(name, displayText, Nothing)
    End Sub

    Public Sub New(ByVal name As String, ByVal displayText As String, ByVal value As Object)
      Me.m_Name = name
      Me.m_DisplayText = displayText
      Me.m_Value = value
    End Sub

    Public Sub New(ByVal name As String, ByVal displayText As String, ByVal value As Object, ByVal options As SynchronizationParameterOption)
      Me.m_Name = name
      Me.m_DisplayText = displayText
      Me.m_Value = value
      Me.m_Options = options
    End Sub

    Public ReadOnly Property Name() As String
      Get
        Return Me.m_Name
      End Get
    End Property
    Private m_Name As String

    Public ReadOnly Property DisplayText() As String
      Get
        Return Me.m_DisplayText
      End Get
    End Property
    Private m_DisplayText As String

    Public Property Value() As Object
      Get
        Return Me.m_Value
      End Get
      Set(ByVal value As Object)
        ' Object.Equals also treats two Nothing values as equal, so assigning the same value
        ' raises no event.
        If Not Object.Equals(Me.m_Value, value) Then
          Me.m_Value = value
          Me.OnParameterChanged()
        End If
      End Set
    End Property
    Private m_Value As Object

    Public Property Effective() As Boolean
      Get
        Return Me.m_Effective
      End Get
      Set(ByVal value As Boolean)
        If Me.m_Effective <> value Then
          Me.m_Effective = value
          Me.OnParameterChanged()
        End If
      End Set
    End Property
    ''' <summary>
    ''' Effective by default, so GetEffectiveValue returns Value until this is cleared.
    ''' </summary>
    Private m_Effective As Boolean = True

    Public Property Direction() As SynchronizationDirection
      Get
        Return Me.m_Direction
      End Get
      Set(ByVal value As SynchronizationDirection)
        Me.m_Direction = value
      End Set
    End Property
    ''' <summary>
    ''' Defaults to Both.
    ''' </summary>
    Private m_Direction As SynchronizationDirection = SynchronizationDirection.Both

    Public Property Options() As SynchronizationParameterOption
      Get
        Return Me.m_Options
      End Get
      Set(ByVal value As SynchronizationParameterOption)
        Me.m_Options = value
      End Set
    End Property
    Private m_Options As SynchronizationParameterOption = SynchronizationParameterOption.None

    Public Property ValueType() As Type
      Get
        Return Me.m_ValueType
      End Get
      Set(ByVal value As Type)
        Me.m_ValueType = value
      End Set
    End Property
    ''' <summary>
    ''' Defaults to Boolean on its own; it is not derived from what Value actually holds.
    ''' </summary>
    Private m_ValueType As Type = GetType(Boolean)

#Region "Events"

    Public Event ParameterChanged(ByVal sender As Object, ByVal e As EventArgs)

    Private Sub OnParameterChanged()
      RaiseEvent ParameterChanged(Me, EventArgs.Empty)
    End Sub

#End Region


    ''' <summary>
    ''' Example: with Effective False, GetEffectiveValue(0) returns 0 whatever Value holds.
    ''' </summary>
    Public Function GetEffectiveValue(ByVal nonEffectiveFallbackValue As Object) As Object
      If Me.Effective Then
        Return Me.Value
      Else
        Return nonEffectiveFallbackValue
      End If
    End Function


  End Class
End Namespace
