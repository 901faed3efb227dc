' Exposes one instance property or field of another object, found by reflection, as an
' ObjectProperty typed T. A write through SetValue converts the incoming value and runs
' validators. It then raises a cancellable changing event, writes the member by reflection, and
' finally raises the changed event and saves if AutoSave applies. An old-value snapshot, taken
' before the first write, backs HasChanged, Save and Cancel as a commit and rollback point. When
' the member's owner implements INotifyPropertyChanged, changes made outside this wrapper are
' reported as changed events too, and m_ModifyingValue keeps the wrapper's own writes from being
' reported twice.
Namespace Properties

#Region "ReflectionMemberProperty"

Public Class ReflectionMemberProperty(Of T)
    Inherits ObjectProperty

#Region "Fields"

    Private m_Member As System.Reflection.MemberInfo
    Private m_MemberOwner As Object

    ''' <summary>
    ''' Value seen at the first read and after each owner notification; it becomes the old value
    ''' when the owner reports an outside change.
    ''' </summary>
    Private m_LastKnownValue As T
    ''' <summary>
    ''' Snapshot that Cancel restores and HasChanged compares against. GetOldValue sets it lazily;
    ''' Save, FastSetValue and outside changes move it forward.
    ''' </summary>
    Private m_OldValue As T

    ''' <summary>
    ''' Stays False until a WriteMember call completes, so Save and Cancel do nothing on a member
    ''' never written through this wrapper.
    ''' </summary>
    Private m_ValueSetOnce As Boolean = False
    Private m_LastKnownValueInitialized As Boolean = False
    Private m_OldValueInitialized As Boolean = False
    ''' <summary>
    ''' True only while WriteMember is writing, so the owner's PropertyChanged for that write does
    ''' not raise a second changed event.
    ''' </summary>
    Private m_ModifyingValue As Boolean = False

    ''' <summary>
    ''' WriteMember counts a property write of a value equal to this as successful without reading
    ''' the member back; it holds T's default until set.
    ''' </summary>
    Private m_PropertyResetValue As T

#End Region

#Region "Public Properties"

    Public ReadOnly Property Member As System.Reflection.MemberInfo
        Get
            Return m_Member
        End Get
    End Property

    Public Shadows Property Value As T
        Get
            Return CType(Me.GetValue(), T)
        End Get
        Set(ByVal value As T)
            Me.SetValue(value)
        End Set
    End Property

    Public Shadows ReadOnly Property DefaultValue As T
        Get
            Return CType(MyBase.DefaultValue, T)
        End Get
    End Property

    Public Overrides ReadOnly Property ValueType As System.Type
        Get
            Return GetType(T)
        End Get
    End Property

    Public Property PropertyResetValue As T
        Get
            Return m_PropertyResetValue
        End Get
        Set(ByVal value As T)
            m_PropertyResetValue = value
        End Set
    End Property

#End Region

#Region "Constructors"

    Public Sub New(ByVal owner As Object, ByVal name As String, ByVal memberName As String)
        Me.New(owner, name, memberName, owner)
    End Sub

    Public Sub New(ByVal owner As Object, ByVal name As String, ByVal memberName As String, ByVal memberOwner As Object)
        MyBase.New(owner, name)
        m_MemberOwner = memberOwner

        ' Looks up a property first and falls back to a field of the same name, instance only,
        ' public or non-public. If neither exists, m_Member stays Nothing and no owner handler is
        ' attached.
        Dim member As System.Reflection.MemberInfo = memberOwner.[GetType]().GetProperty(memberName, System.Reflection.BindingFlags.Instance Or System.Reflection.BindingFlags.[Public] Or System.Reflection.BindingFlags.NonPublic)

        If member Is Nothing Then
            member = memberOwner.[GetType]().GetField(memberName, System.Reflection.BindingFlags.Instance Or System.Reflection.BindingFlags.[Public] Or System.Reflection.BindingFlags.NonPublic)
        End If

        AssignMember(member)
    End Sub

    Public Sub New(ByVal owner As Object, ByVal name As String, ByVal member As System.Reflection.PropertyInfo)
        MyBase.New(owner, name)
        m_MemberOwner = owner
        AssignMember(member)
    End Sub

    Public Sub New(ByVal owner As Object, ByVal name As String, ByVal member As System.Reflection.FieldInfo)
        MyBase.New(owner, name)
        m_MemberOwner = owner
        AssignMember(member)
    End Sub

    Private Sub AssignMember(ByVal member As System.Reflection.MemberInfo)
        m_Member = member

        ' Subscribing to the owner lets changes made directly on the member, not through this
        ' wrapper, reach OnOwnerPropertyChanged.
        If m_Member IsNot Nothing Then
            If TypeOf m_MemberOwner Is System.ComponentModel.INotifyPropertyChanged Then
                AddHandler DirectCast(m_MemberOwner, System.ComponentModel.INotifyPropertyChanged).PropertyChanged, AddressOf OnOwnerPropertyChanged
            End If
        End If
    End Sub

#End Region

#Region "Functions"

    ''' <summary>
    ''' Rejects writes to read-only properties, then passes the value through every
    ''' ValidatorAttribute in turn. Each validator receives the previous one's result, so validators
    ''' can coerce the value step by step.
    ''' </summary>
    Protected Overridable Function ValidateValue(ByVal value As T) As T
        If IsReadOnly Then
            Throw New InvalidOperationException(String.Format("The property ""{0}"" of the object ""{1}"" is readonly.", DisplayName, Owner.[GetType]()))
        End If

        Dim listValidators As List(Of ValidatorAttribute) = GetAttributes(Of ValidatorAttribute)(True)

        For Each validator As ValidatorAttribute In listValidators
            value = CType(validator.Validate(Me, value), T)
        Next

        Return value
    End Function

    ''' <summary>
    ''' Reads the member fresh on every call; only the first read seeds m_LastKnownValue.
    ''' </summary>
    Protected Overrides Function GetValue() As Object
        Dim result As T

        ' Any member that is not a FieldInfo is treated as a PropertyInfo.
        If TypeOf m_Member Is System.Reflection.FieldInfo Then
            result = CType(DirectCast(m_Member, System.Reflection.FieldInfo).GetValue(m_MemberOwner), T)
        Else
            result = CType(DirectCast(m_Member, System.Reflection.PropertyInfo).GetValue(m_MemberOwner), T)
        End If

        If Not m_LastKnownValueInitialized Then
            m_LastKnownValue = result
            m_LastKnownValueInitialized = True
        End If

        Return result
    End Function

    ''' <summary>
    ''' Takes the snapshot from the member's current value on first use only; later calls return the
    ''' stored snapshot even if the member has changed since.
    ''' </summary>
    Private Function GetOldValue() As T
        If Not m_OldValueInitialized Then
            m_OldValue = CType(GetValue(), T)
            m_OldValueInitialized = True
        End If

        Return m_OldValue
    End Function

    Protected Overrides Sub SetValue(ByVal value As Object)
        ' Equality is checked after conversion and validation, so a value that ends up equal to
        ' the current one raises no events. Example: current 5 and incoming string "5" converts to
        ' 5, and nothing happens.
        Dim currentValue = CType(GetValue(), T)

        value = ConvertValueToWrite(value)

        ' Validators run unless the owner implements IPropertyValidationHandler and has them
        ' switched off.
        If Not (TypeOf Me.Owner Is IPropertyValidationHandler) OrElse DirectCast(Me.Owner, IPropertyValidationHandler).PropertyValidatorsEnabled Then
            value = ValidateValue(CType(value, T))
        End If

        If Not Object.Equals(value, currentValue) Then
            Dim e = New PropertyValueChangingEventArgs(Me, currentValue, value)
            OnValueChanging(e)

            ' A cancelled change, or a property write whose read-back does not match, is reported
            ' as a cancellation instead of a change.
            If Not e.Cancel AndAlso WriteMember(CType(value, T)) Then
                OnValueChanged(New PropertyValueChangedEventArgs(Me, e.CurrentValue, value))

                ' With AutoSavePropertyAttribute, each successful change immediately becomes the
                ' new Cancel point.
                If Me.HasAttribute(Of AutoSavePropertyAttribute)(True, True) Then
                    Save()
                End If
            Else
                OnValueChangeCancelled(New PropertyValueChangeCancelledEventArgs(Me, currentValue, value))
            End If
        End If
    End Sub

    ''' <summary>
    ''' Skips validation and the changing event and writes even when the value is unchanged. When
    ''' the value differs, the snapshot is set to the prior value after the write, so a later Cancel
    ''' returns to just before this call.
    ''' </summary>
    Public Overrides Sub FastSetValue(ByVal value As Object)
        Dim currentValue = CType(GetValue(), T)

        value = ConvertValueToWrite(value)

        Dim valueChanged As Boolean = WriteMember(CType(value, T))

        If Not Object.Equals(value, currentValue) Then
            m_OldValue = currentValue
            m_OldValueInitialized = True

            If valueChanged Then
                OnValueChanged(New PropertyValueChangedEventArgs(Me, currentValue, value))

                If Me.HasAttribute(Of AutoSavePropertyAttribute)(True, True) Then
                    Save()
                End If
            End If
        End If
    End Sub

    ''' <summary>
    ''' Enums are parsed from the value's string form, so both names and numeric text work. Other
    ''' IConvertible values are converted to T with the invariant culture, and an empty string for a
    ''' non-string class type becomes Nothing. Any conversion exception is swallowed and the
    ''' original value is returned as is.
    ''' </summary>
    Private Function ConvertValueToWrite(ByVal newValue As Object) As Object
        Try
            If newValue IsNot Nothing AndAlso Me.ValueType.IsEnum Then
                newValue = System.Enum.Parse(Me.ValueType, newValue.ToString())
            ElseIf TypeOf newValue Is IConvertible Then
                If TypeOf newValue Is String AndAlso String.IsNullOrEmpty(CStr(newValue)) AndAlso Me.ValueType IsNot GetType(String) AndAlso Me.ValueType.IsClass Then
                    newValue = Nothing
                Else
                    newValue = DirectCast(newValue, IConvertible).ToType(GetType(T), System.Globalization.CultureInfo.InvariantCulture)
                End If
            End If
        Catch ex As Exception
        End Try

        Return newValue
    End Function

    ''' <summary>
    ''' Nothing to refresh, since GetValue reads the member directly each time.
    ''' </summary>
    Public Overrides Sub RefreshValue()
    End Sub

    ''' <summary>
    ''' Takes the old-value snapshot before the first write, then writes by reflection. For a
    ''' property, it reads the value back and returns False if the getter does not return what was
    ''' set, unless the value equals PropertyResetValue. A field write returns True.
    ''' m_ModifyingValue is cleared in Finally, so an exception from the setter does not leave
    ''' outside notifications suppressed.
    ''' </summary>
    Protected Overridable Function WriteMember(ByVal value As T) As Boolean
        Dim result As Boolean = True

        Try
            GetOldValue()

            m_ModifyingValue = True

            If TypeOf m_Member Is System.Reflection.FieldInfo Then
                DirectCast(m_Member, System.Reflection.FieldInfo).SetValue(m_MemberOwner, value)
            Else
                DirectCast(m_Member, System.Reflection.PropertyInfo).SetValue(m_MemberOwner, value)

                If Object.Equals(value, Me.PropertyResetValue) Then
                    result = True
                Else
                    result = Object.Equals(GetValue(), value)
                End If
            End If
        Finally
            m_ModifyingValue = False
        End Try

        ' Reached only when the write did not throw.
        m_ValueSetOnce = True

        Return result
    End Function

    ''' <summary>
    ''' Commits the current value as the new Cancel point; a value implementing ICancellableState
    ''' also commits its own inner state.
    ''' </summary>
    Public Overrides Sub Save(ByVal force As Boolean)
        If Not m_ValueSetOnce Then
            Return
        End If

        Dim currentValue = CType(GetValue(), T)
        If TypeOf currentValue Is ICancellableState Then
            DirectCast(currentValue, ICancellableState).Save()
        End If

        m_OldValue = currentValue
        m_OldValueInitialized = True
    End Sub

    ''' <summary>
    ''' Restores the snapshot by writing it back, then lets an ICancellableState value roll back its
    ''' inner state. HasChanged is evaluated before the write, so the changed event fires only if
    ''' something differed. The event reports the current value as old and the snapshot as new:
    ''' snapshot 3 and current 7 writes 3 and reports 7 to 3.
    ''' </summary>
    Public Overrides Sub Cancel()
        If Not m_ValueSetOnce Then
            Return
        End If

        Dim currentValue = CType(GetValue(), T)
        Dim valueChanged As Boolean
        Dim oldValue As T
        Dim changedEvent As PropertyValueChangedEventArgs

        oldValue = GetOldValue()
        valueChanged = HasChanged()
        changedEvent = New PropertyValueChangedEventArgs(Me, currentValue, oldValue)

        If WriteMember(oldValue) Then
            If TypeOf oldValue Is ICancellableState Then
                DirectCast(oldValue, ICancellableState).Cancel()
            End If

            If valueChanged Then
                OnValueChanged(changedEvent)
            End If
        End If
    End Sub

    ''' <summary>
    ''' A value equal to the snapshot still counts as changed when it implements ICancellableState
    ''' and reports inner changes, such as the same list object with edited items.
    ''' </summary>
    Public Overrides Function HasChanged() As Boolean
        Dim currentValue = CType(GetValue(), T)
        Dim oldValue = GetOldValue()

        If Not Object.Equals(currentValue, oldValue) Then
            Return True
        End If

        If TypeOf currentValue Is ICancellableState AndAlso DirectCast(currentValue, ICancellableState).HasChanged() Then
            Return True
        End If

        Return False
    End Function

    Private Sub OnOwnerPropertyChanged(ByVal sender As Object, ByVal e As System.ComponentModel.PropertyChangedEventArgs)
        ' The member name match ignores case.
        If String.Equals(e.PropertyName, m_Member.Name, StringComparison.InvariantCultureIgnoreCase) Then
            Dim currentValue = CType(GetValue(), T)

            ' Only notifications outside WriteMember raise a changed event, and those also move
            ' the snapshot, so an outside change becomes the new Cancel point.
            If Not m_ModifyingValue Then
                m_OldValue = currentValue
                m_OldValueInitialized = True
                OnValueChanged(New PropertyValueChangedEventArgs(Me, m_LastKnownValue, currentValue))
            End If

            ' Updated in both cases so the next outside change reports the correct old value.
            m_LastKnownValue = currentValue
            m_LastKnownValueInitialized = True
        End If
    End Sub

#End Region

End Class

#End Region

End Namespace
