Namespace Lon.Drf
''' <summary>
''' Represents the limit of a DRF format.
''' </summary>
Public Class Limit

#Region "Private Fields"

  ''' <summary>
  ''' Stored in base form. Minimum and Maximum convert through the owner's format when one with
  ''' ConversionInfo exists.
  ''' </summary>
  Private m_Minimum As Double
  Private m_Maximum As Double
  Private m_IsTypeLimits As Boolean
  Private m_Owner As TreeNodeBase

#End Region

#Region "Public Properties"
  ''' <summary>
  ''' Gets or sets the minimum value of the current <see cref="Limit"/>, in its base form.
  ''' </summary>
  Public Property MinimumBase As Double
    Get
      Return m_Minimum
    End Get
    Set(value As Double)
      VerifyReadOnlyInstance()
      m_Minimum = value
    End Set
  End Property

  ''' <summary>
  ''' Gets or sets the maximum value of the current <see cref="Limit"/>, in its base form.
  ''' </summary>
  Public Property MaximumBase As Double
    Get
      Return m_Maximum
    End Get
    Set(value As Double)
      VerifyReadOnlyInstance()
      m_Maximum = value
    End Set
  End Property

  ''' <summary>
  ''' Gets or sets the minimum value of the current <see cref="Limit"/>.
  ''' </summary>
  Public Property Minimum As Double
    Get
      'If the limit has no owner or no format or no conversion, there is no base/current difference
      If m_Owner Is Nothing OrElse m_Owner.Format Is Nothing OrElse m_Owner.Format.ConversionInfo Is Nothing Then Return MinimumBase

      'Special case : if this node is a root node, we still need to get the conversion
      If m_Owner.IsRoot Then
        Return m_Owner.Format.ConversionInfo.ConvertValueFromBase(MinimumBase)
      End If
      Return m_Owner.Format.ConversionInfo.ConvertValueFromBase(MinimumBase, m_Owner.FullName)
    End Get
    Set(value As Double)
      ' The value is stored converted back to base form, so reading Minimum returns what was set
      ' only if the conversion round-trips.
      VerifyReadOnlyInstance()

      'If the limit has no owner or no format or no conversion, there is no base/current difference
      If m_Owner Is Nothing OrElse m_IsTypeLimits OrElse m_Owner.Format Is Nothing OrElse m_Owner.Format.ConversionInfo Is Nothing Then
        m_Minimum = value
      Else
        'Special case : if this node is a root node, we still need to set the conversion
        If m_Owner.IsRoot Then
          m_Minimum = m_Owner.Format.ConversionInfo.ConvertValueToBase(value)
        Else
          m_Minimum = m_Owner.Format.ConversionInfo.ConvertValueToBase(value, m_Owner.FullName)
        End If
      End If
    End Set
  End Property

  ''' <summary>
  ''' Gets or sets the maximum value of the current <see cref="Limit"/>.
  ''' </summary>
  Public Property Maximum As Double
    Get
      'If the limit has no owner or no format or no conversion, there is no base/current difference
      If m_Owner Is Nothing OrElse m_Owner.Format Is Nothing OrElse m_Owner.Format.ConversionInfo Is Nothing Then Return MaximumBase

      'Special case : if this node is a root node, we still need to get the conversion
      If m_Owner.IsRoot Then
        Return m_Owner.Format.ConversionInfo.ConvertValueFromBase(MaximumBase)
      End If
      Return m_Owner.Format.ConversionInfo.ConvertValueFromBase(MaximumBase, m_Owner.FullName)
    End Get
    Set(value As Double)
      VerifyReadOnlyInstance()

      'If the limit has no owner or no format or no conversion, there is no base/current difference
      If m_Owner Is Nothing OrElse m_IsTypeLimits OrElse m_Owner.Format Is Nothing OrElse m_Owner.Format.ConversionInfo Is Nothing Then
        m_Maximum = value
      Else
        'Special case : if this node is a root node, we still need to set the conversion
        If m_Owner.IsRoot Then
          m_Maximum = m_Owner.Format.ConversionInfo.ConvertValueToBase(value)
        Else
          m_Maximum = m_Owner.Format.ConversionInfo.ConvertValueToBase(value, m_Owner.FullName)
        End If
      End If
    End Set
  End Property

  ''' <summary>
  ''' Gets a value that indicates whether the current <see cref="Limit"/> instance is a readonly instance, representing the type limits of the current node.
  ''' </summary>
  Public ReadOnly Property IsReadOnly As Boolean
    Get
      ' True only for type limits, whose setters all throw.
      Return m_IsTypeLimits
    End Get
  End Property
#End Region

#Region "Constructors"

  ''' <summary>
  ''' Creates a new instance of the <see cref="Limit"/> class.
  ''' </summary>
  Public Sub New()
  End Sub

  ''' <summary>
  ''' Creates a new instance of the <see cref="Limit"/> class.
  ''' </summary>
  ''' <param name="minimum">The minimum value of the current <see cref="Limit"/>.</param>
  ''' <param name="maximum">The maximum value of the current <see cref="Limit"/>.</param>
  Public Sub New(minimum As Double, maximum As Double)
    ' Public limits have no owner, so Minimum and Maximum always equal their base values and
    ' remain writable.
    Me.New(minimum, maximum, False, Nothing)
  End Sub

  ''' <summary>
  ''' Only code in this assembly can create type limits or give a limit an owner.
  ''' </summary>
  Friend Sub New(minimum As Double, maximum As Double, isTypeLimits As Boolean, owner As TreeNodeBase)
    m_Minimum = minimum
    m_Maximum = maximum
    m_IsTypeLimits = isTypeLimits
    m_Owner = owner
  End Sub

#End Region

#Region "Private Methods"

  ''' <summary>
  ''' Every setter calls this first, so the values of type limits never change after construction.
  ''' </summary>
  Private Sub VerifyReadOnlyInstance()
    If m_IsTypeLimits = True Then Throw New InvalidOperationException("The limits of the current instance are read only and cannot be changed.")
  End Sub

#End Region

End Class
End Namespace
