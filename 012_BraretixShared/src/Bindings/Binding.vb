' Binding links one source and one target. It listens to ValueChanged on both and copies values in
' the directions allowed by the UpdateMode flags. It also keeps IsInSync and LastError current and
' raises an event when either changes. Bind registers the handlers, attaches itself to the target
' and then registers with the source, and Unbind reverses this. Dispose unbinds and asks the
' owning manager to drop the binding. While a copy is in progress the Updating flag makes both
' handlers ignore the change events that the write raises, so a copy never bounces back.
Imports System.Globalization
Imports Braretix.Shared.Tools

Namespace Bindings
''' <summary>
''' Represents a data binding between a binding source and a binding target.
''' </summary>
Public Class Binding
    Implements IBinding, IStringFormattable

#Region " Instance Data "
    ''' <summary>
    ''' m_Disposing guards against re-entry: Dispose calls Manager.DisposeBinding, and the manager's
    ''' DisposeBinding calls Dispose on the binding again, so that nested call must return at once.
    ''' </summary>
    Private m_Disposed, m_Disposing, m_IsBound As Boolean
    Private m_Manager As IBindingManager
    Private m_Source As IBindingSource
    Private m_Target As IBindingTarget
    Private m_UpdateMode As BindingUpdateMode
    Private m_LastError As BindingError
    ''' <summary>
    ''' m_Updating is True only while UpdateSourceFromTarget or UpdateTargetFromSource is writing a
    ''' value.
    ''' </summary>
    Private m_Updating, m_IsInSync As Boolean
#End Region

    Public ReadOnly Property Manager As IBindingManager Implements IBinding.Manager
        Get
            Return m_Manager
        End Get
    End Property

    Public ReadOnly Property Source As IBindingSource Implements IBinding.Source
        Get
            Return m_Source
        End Get
    End Property

    Public ReadOnly Property Target As IBindingTarget Implements IBinding.Target
        Get
            Return m_Target
        End Get
    End Property

    Public ReadOnly Property IsBound As Boolean Implements IBinding.IsBound
        Get
            Return m_IsBound
        End Get
    End Property


    Public ReadOnly Property IsInSync As Boolean Implements IBinding.IsInSync
        Get
            Return m_IsInSync
        End Get
    End Property

    Public ReadOnly Property Disposed As Boolean Implements IBinding.Disposed
        Get
            Return m_Disposed
        End Get
    End Property

    Public ReadOnly Property Disposing As Boolean Implements IBinding.Disposing
        Get
            Return m_Disposing
        End Get
    End Property

    Public Property UpdateMode As BindingUpdateMode Implements IBinding.UpdateMode
        Get
            Return m_UpdateMode
        End Get
        Set(value As BindingUpdateMode)
            m_UpdateMode = value
        End Set
    End Property


    Public ReadOnly Property LastError As BindingError Implements IBinding.LastError
        Get
            Return m_LastError
        End Get
    End Property

    Protected Property Updating As Boolean
        Get
            Return m_Updating
        End Get
        Set(value As Boolean)
            m_Updating = value
        End Set
    End Property


    Public Event IsInSyncChanged As IBinding.IsInSyncChangedEventHandler Implements IBinding.IsInSyncChanged
    Public Event ValueUpdated As IBinding.ValueUpdatedEventHandler Implements IBinding.ValueUpdated
    Public Event [Error] As IBinding.ErrorEventHandler Implements IBinding.Error


    ''' <summary>
    ''' Initializes a new <see cref="Binding"/> object.
    ''' </summary>
    ''' <param name="manager">The owning <see cref="IBindingManager"/></param>
    ''' <param name="source">The binding source.</param>
    ''' <param name="target">The binding target.</param>
    Public Sub New(ByVal manager As IBindingManager, ByVal source As IBindingSource, ByVal target As IBindingTarget)
        ' Starts True, so the Unbind at the start of the first Bind changes it to False and raises
        ' IsInSyncChanged once before the bound state is evaluated.
        m_IsInSync = True
        m_Manager = manager
        m_Source = source
        m_Target = target
    End Sub


    Public Sub Dispose() Implements IDisposable.Dispose
        If m_Disposed OrElse m_Disposing Then
            Exit Sub
        End If

        ' The Finally clears the flag even if unbinding or the manager call throws. In that case
        ' the references below are kept and m_Disposed stays False, so Dispose can be called
        ' again.
        m_Disposing = True
        Try
            Unbind()
            Me.Manager.DisposeBinding(Me)
        Finally
            m_Disposing = False
        End Try

        m_Source = Nothing
        m_Target = Nothing
        m_Manager = Nothing
        m_Disposed = True
    End Sub

    ''' <summary>
    ''' Establishes the binding.
    ''' </summary>
    ''' <param name="force">Indicates whether to force the binding in case the binding targetis already bound to a binding.</param>
    Public Overridable Sub Bind(ByVal force As Boolean) Implements IBinding.Bind
        ' Unbinding first removes any handlers left from an earlier Bind, so calling Bind twice
        ' does not register each handler twice.
        Unbind()
        Try
            ClearLastError()
            RegisterHandlers()
            Target.SetBinding(Me, force)
            Source.AddBinding(Me)
        Catch ex As Exception
            ' On failure the partial registration is undone and the error is recorded and raised.
            ' Any exception other than a BindingException is wrapped in one that names this source
            ' and target, and a BindingException is rethrown as is.
            Unbind()
            OnError(New BindingError("Failed to bind objects", ex))
            If TypeOf ex IsNot BindingException Then
                Throw New BindingException(Source, Target, "Binding failed", ex)
            Else
                Throw
            End If
        End Try

        ' IsBound becomes True only after every step succeeded, and only then is the sync state
        ' evaluated against real values.
        m_IsBound = True
        EvaluateIsInSync()
    End Sub

    ''' <summary>
    ''' Removes the binding.
    ''' </summary>
    Public Overridable Sub Unbind() Implements IBinding.Unbind
        UnregisterHandlers()
        ' The target is detached only if it still points to this binding, so unbinding does not
        ' detach another binding that has since taken the target.
        If Target.Binding Is Me Then
            Target.SetBinding(Nothing, False)
        End If
        Source.RemoveBinding(Me)
        m_IsBound = False
        EvaluateIsInSync()
    End Sub

    Protected Overridable Sub RegisterHandlers()
        AddHandler Source.ValueChanged, AddressOf OnSourceValueChanged
        AddHandler Target.ValueChanged, AddressOf OnTargetValueChanged
    End Sub

    Protected Overridable Sub UnregisterHandlers()
        RemoveHandler Source.ValueChanged, AddressOf OnSourceValueChanged
        RemoveHandler Target.ValueChanged, AddressOf OnTargetValueChanged
    End Sub

    Protected Overridable Sub OnSourceValueChanged(ByVal sender As Object, ByVal e As BindingSourceEventArgs)
        If Updating Then
            Exit Sub
        End If

        ' UpdateMode is tested as a bit flag. If the OnSourceChange bit is set, the target is
        ' copied from the source and any failure is swallowed by TryUpdateValue but still stored
        ' in LastError. Otherwise only the sync state is refreshed.
        If (UpdateMode And BindingUpdateMode.OnSourceChange) = BindingUpdateMode.OnSourceChange Then
            TryUpdateValue(BindingUpdateDirection.TargetFromSource)
        Else
            EvaluateIsInSync()
        End If
    End Sub

    Protected Overridable Sub OnTargetValueChanged(ByVal sender As Object, ByVal e As BindingTargetEventArgs)
        If Updating Then
            Exit Sub
        End If

        If (UpdateMode And BindingUpdateMode.OnTargetChange) = BindingUpdateMode.OnTargetChange Then
            TryUpdateValue(BindingUpdateDirection.SourceFromTarget)
        Else
            EvaluateIsInSync()
        End If
    End Sub

    Protected Overridable Sub EvaluateIsInSync()
        ' An unbound binding always reports out of sync, and the event fires only when the state
        ' actually flips.
        Dim _isSync As Boolean = False
        If IsBound Then
            _isSync = AreValuesInSync()
        End If

        If m_IsInSync <> _isSync Then
            m_IsInSync = _isSync
            RaiseEvent IsInSyncChanged(Me, New BindingEventArgs(Me))
        End If
    End Sub

    Protected Overridable Function AreValuesInSync() As Boolean Implements IBinding.AreValuesInSync
        ' A missing source or target placeholder never counts as in sync.
        If TypeOf Source Is MissingBindingSource OrElse TypeOf Target Is MissingBindingTarget Then
            Return False
        End If

        Dim _sourceValue As Object = Source.Value
        Dim _targetValue As Object = Target.Value
        ' The comparison type comes from the target's current value, falling back to the declared
        ' ValueType when that value is Nothing.
        Dim _targetType As Type = If(_targetValue IsNot Nothing, _targetValue.GetType(), Target.ValueType)

        Select Case True
            Case _targetType.IsEnum
                Try
                    ' The source text is parsed into the target enum, so a source string "Red" can
                    ' equal the enum member Red. If parsing fails, including a Nothing source, the
                    ' value is left as it was.
                    _sourceValue = [Enum].Parse(_targetType, _sourceValue.ToString())
                Catch parseEx As Exception
                End Try
            Case _targetType Is GetType(Double) OrElse _targetType Is GetType(Single)
                Try
                    ' Both sides are formatted with at most six decimals in the current culture
                    ' and parsed back. For example, 1.2345678 and 1.23456789 both become
                    ' "1.234568", so they compare equal, and a Single target is compared as a
                    ' Double.
                    _sourceValue = NumberTools.ParseDouble(String.Format("{0:#,0.######}", _sourceValue))
                Catch parseEx As Exception
                End Try

                Try
                    _targetValue = NumberTools.ParseDouble(String.Format("{0:#,0.######}", _targetValue))
                Catch parseEx As Exception
                End Try
            Case TypeOf _sourceValue Is IConvertible
                ' Unfortunately does not handle any precedent that may occur such as rounding issues, different number formats and so
                ' Most of the time will handle NULL (read Nothing) raised by invalid type casts
                Try
                    ' Other convertible sources are converted to the target type with the
                    ' invariant culture; for example, the string "42" becomes Integer 42 for an
                    ' Integer target. If the conversion fails, the original value is kept.
                    _sourceValue = DirectCast(_sourceValue, IConvertible).ToType(_targetType, CultureInfo.InvariantCulture)
                Catch ex As Exception

                End Try
        End Select

        ' Object.Equals treats two Nothing values as equal.
        Return Object.Equals(_sourceValue, _targetValue)
    End Function

#Region " Data Updates "
    ''' <summary>
    ''' Returns False on any failure instead of throwing. The error details are still available
    ''' through LastError and the Error event raised inside UpdateValue.
    ''' </summary>
    Public Overridable Function TryUpdateValue(ByVal direction As BindingUpdateDirection) As Boolean Implements IBinding.TryUpdateValue
        Try
            UpdateValue(direction)
            Return True
        Catch ex As Exception
            Return False
        End Try
    End Function

    Public Overridable Sub UpdateValue(ByVal direction As BindingUpdateDirection) Implements IBinding.UpdateValue
        ' Cleared first, so LastError only ever describes the latest update attempt.
        ClearLastError()
        Try
            If Not m_IsBound Then
                Throw New InvalidOperationException("Cannot update unbound objects")
            End If

            Select Case direction
                Case BindingUpdateDirection.None
                    ' Exit Sub inside the Try still runs the Finally, so None refreshes the sync
                    ' state but raises no ValueUpdated.
                    Exit Sub
                Case BindingUpdateDirection.SourceFromTarget : UpdateSourceFromTarget()
                Case BindingUpdateDirection.TargetFromSource : UpdateTargetFromSource()
            End Select
        Catch ex As Exception
            ' The error is recorded and raised before the rethrow, and the Finally re-evaluates
            ' the sync state either way. ValueUpdated is reached only on success.
            OnError(New BindingUpdateError(direction, "Failed to synchronize bound object values", ex))
            Throw
        Finally
            EvaluateIsInSync()
        End Try
        OnValueUpdated(direction)
    End Sub

    Protected Overridable Sub UpdateSourceFromTarget()
        Try
            ' Set before the write so the handlers ignore the ValueChanged raised by the write;
            ' the Finally resets it even when the write throws.
            Updating = True

            If TypeOf Target Is MissingBindingTarget Then
                Throw New InvalidOperationException("Missing binding target.")
            End If

            Dim _value As Object = Target.Value

            Source.Value = _value
        Finally
            Updating = False
        End Try
    End Sub

    Protected Overridable Sub UpdateTargetFromSource()
        Try
            ' Same guard as in UpdateSourceFromTarget, in the opposite direction.
            Updating = True

            If TypeOf Source Is MissingBindingSource Then
                Throw New InvalidOperationException("Missing binding source.")
            End If

            Dim _value As Object = Source.Value

            Target.Value = _value
        Finally
            Updating = False
        End Try
    End Sub

    Protected Overridable Sub OnValueUpdated(ByVal direction As BindingUpdateDirection)
        RaiseEvent ValueUpdated(Me, New BindingUpdateEventArgs(Me, direction))
    End Sub
#End Region

    Protected Overridable Sub ClearLastError()
        m_LastError = Nothing
    End Sub

    Protected Overridable Sub OnError(ByVal [error] As BindingError)
        ' Stored before the event is raised, so handlers can already read LastError.
        m_LastError = [error]
        RaiseEvent [Error](Me, New BindingErrorEventArgs(Me, [error]))
    End Sub

    Public Function GetFormattedString(ByVal formatter As IStringFormatter) As String Implements IStringFormattable.GetFormattedString
        Return formatter.FormatObjectString(Me)
    End Function
End Class
End Namespace
