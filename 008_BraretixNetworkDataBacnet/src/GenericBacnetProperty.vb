Imports System.Globalization
Imports System.Reflection
Imports System.Runtime.InteropServices
Imports Braretix.Network.Data.Bacnet.Asn
Imports Braretix.Network.Data.Units
Imports Braretix.Shared.Properties

''' <summary>
''' Represents a generic bacnet property
''' </summary>
Public Class GenericBacnetProperty(Of T)
    Inherits BacnetProperty

#Region " VARIABLES "
    ''' <summary>
    ''' Stored in base form. For unit-aware subclasses this means base units.
    ''' </summary>
    Private m_Value As T
    ''' <summary>
    ''' Baseline for HasChanged and Cancel. Save and value-changing FastSetValue calls reset it.
    ''' </summary>
    Private m_OldValue As T
    ''' <summary>
    ''' While False, a StandardBacnetObject owner reads the value from the device on the next
    ''' access.
    ''' </summary>
    Private m_ValueHasBeenRead As Boolean
#End Region

#Region " PROPERTIES "

    <AsnMember()> Public Shadows Property Value() As T
        Get
            Return GetValue()
        End Get
        Set(value As T)
            SetValue(value)
        End Set
    End Property

    Public Shadows ReadOnly Property DefaultValue As T
        Get
            Return CType(MyBase.DefaultValue, T)
        End Get
    End Property

    Public Overrides ReadOnly Property ValueType As Type
        Get
            Return GetType(T)
        End Get
    End Property

#End Region

#Region " CONSTRUCTORS "

    <DebuggerStepThrough()>
    Public Sub New(owner As Object, name As String)
        MyBase.New(owner, name, True)
        ' The old value and the current value share one collection instance, so edits made
        ' inside the collection never make HasChanged True. The read flag stays False, so the
        ' first access still reads from the device.
        If GetType(T).IsGenericType AndAlso GetType(T).GetGenericTypeDefinition Is GetType(ObjectPropertyCollection(Of )) Then
            '' Since objectproperty collection are not null by default, we create an instance so
            '' that the value in not null.
            Me.m_Value = CType(Activator.CreateInstance(GetType(T)), T)
            Me.m_OldValue = Me.m_Value
            Me.IsNull = False
        End If
    End Sub

    Public Sub New(owner As Object, name As String, value As T)
        ' Only a null reference counts as null here. A value-type default such as 0 does not.
        MyBase.New(owner, name, value Is Nothing)
        ' FastSetValue marks the value as read, so a property built with a value never reads
        ' from the device on first access.
        Me.FastSetValue(value)
        ' Makes the new property start unchanged.
        Me.m_OldValue = value
    End Sub

#End Region

    ''' <summary>
    ''' Validates the property value.
    ''' </summary>
    ''' <exception cref="System.InvalidOperationException">Thrown if the property is readonly.</exception>
    Protected Overridable Function ValidateValue(value As T) As T

        ' The read-only check runs before any validator. Validators run in order, and each one
        ' receives the previous validator's output.
        If Me.IsReadOnly Then
            Throw New InvalidOperationException(String.Format("The property ""{0}"" of the object ""{1}"" is readonly.", Me.DisplayName, Me.Owner.GetType))
        End If

        Dim validators As List(Of ValidatorAttribute) = Me.GetAttributes(Of ValidatorAttribute)(True)
        For Each validator As ValidatorAttribute In validators
            value = CType(validator.Validate(Me, value), T)
        Next
        Return value

    End Function

    ''' <summary>
    ''' Get the value.
    ''' </summary>
    Protected Overrides Function GetValue() As Object
        ' Only StandardBacnetObject owners read lazily. Other owners always get the in-memory
        ' value.
        If (Not Me.m_ValueHasBeenRead) AndAlso (TypeOf Me.Owner Is StandardBacnetObject) Then
            GetValueFromServer()
        End If
        Return Me.m_Value
    End Function

    ''' <summary>
    ''' Read from server
    ''' </summary>
    Protected Overridable Sub GetValueFromServer()
        ' The flag is set only after ReadProperty returns, so a read that throws is tried
        ' again on the next access.
        CType(Me.Owner, StandardBacnetObject).ReadProperty(Me)
        Me.m_ValueHasBeenRead = True
    End Sub

    ''' <summary>
    ''' Set a value.
    ''' </summary>
    ''' <exception cref="System.InvalidOperationException">Thrown if the property is readonly.</exception>
    Protected Overrides Sub SetValue(value As Object)

        '' Convert the string value into correct type.
        Try
            ' Conversion errors are swallowed and the original value is kept. Invariant
            ' culture means "1.5" converts the same way under every current culture. Enum
            ' parsing accepts names and numeric strings.
            If (value IsNot Nothing) AndAlso (GetType(T).IsEnum) Then
                value = [Enum].Parse(GetType(T), value.ToString)
            ElseIf TypeOf value Is IConvertible Then
                value = CType(value, IConvertible).ToType(GetType(T), CultureInfo.InvariantCulture)
            End If
        Catch ex As Exception

        End Try

        '' Only validate the value if the owner implements IPropertyValidatorHandler AND PropertyValidatorsEnabled returns True
        If TypeOf Me.Owner IsNot IPropertyValidationHandler OrElse CType(Me.Owner, IPropertyValidationHandler).PropertyValidatorsEnabled Then
            ' Validation runs when the owner does not implement the handler, or when
            ' validators are enabled. An unread property always counts as changed, so the
            ' first set raises the changing and changed events even for an equal value. A
            ' cancelled change leaves the value and the read flag untouched.
            value = Me.ValidateValue(CType(value, T))
        End If

        '' Null value to false
        Me.IsNull = False

        '' If value is different, try to set it
        If (Not Me.m_ValueHasBeenRead) OrElse (Not Object.Equals(value, Me.m_Value)) Then

            '' Create event
            Dim e As New PropertyValueChangingEventArgs(Me, Me.m_Value, value)

            '' Raise the event
            Me.OnValueChanging(e)

            '' If the event is not canceled, change the value
            If Not e.Cancel Then
                '' Change the value
                Me.m_Value = CType(value, T)

                '' Value has been read
                Me.m_ValueHasBeenRead = True

                '' Raise the event
                Me.OnValueChanged(New PropertyValueChangedEventArgs(Me, e.CurrentValue, Me.m_Value))
            Else
                '' Raise the event
                Me.OnValueChangeCancelled(New PropertyValueChangeCancelledEventArgs(Me, Me.m_Value, value))
            End If

        End If

    End Sub

    ''' <summary>
    ''' Sets a value without validating.
    ''' </summary>
    ''' <exception cref="System.InvalidOperationException">Thrown if the property is readonly.</exception>
    Public Overrides Sub FastSetValue(value As Object)

        '' If value is different, try to set it
        Dim hasVal As Boolean

        '' Convert the string value into correct type.
        Try
            ' Unlike SetValue, this path skips validation, the read-only check and the
            ' cancellable ValueChanging event.
            If (value IsNot Nothing) AndAlso (Me.ValueType.IsEnum) Then
                value = [Enum].Parse(Me.ValueType, value.ToString)
            ElseIf TypeOf value Is IConvertible Then
                value = CType(value, IConvertible).ToType(GetType(T), CultureInfo.InvariantCulture)
            End If
        Catch ex As Exception

        End Try

        ' True when the value was never read or differs from the stored value. Events and the
        ' baseline update only happen in that case.
        hasVal = Not (Me.m_ValueHasBeenRead AndAlso Object.Equals(value, Me.m_Value))

        '' Create the event (in case we need to fire it)
        Dim e As New PropertyValueChangedEventArgs(Me, Me.m_Value, value)

        '' Set the value
        Me.m_Value = CType(value, T)
        Me.m_ValueHasBeenRead = True

        '' Null value to false
        Me.IsNull = False

        '' If old value was different, raise event
        If hasVal Then
            ' Values assigned this way become the new baseline, so they never count as unsaved
            ' edits.
            Me.m_OldValue = Me.m_Value
            Me.OnValueChanged(e)
        End If

    End Sub

    ''' <summary>
    ''' Get the value from the server.
    ''' </summary>
    Public Overrides Sub RefreshValue()
        ' ReadOnce members keep their cached value. Only attributes declared directly on the
        ' member count. A property with no declaring member is never re-read.
        If (Me.DeclaringReflectionMember IsNot Nothing) AndAlso (Not Me.DeclaringReflectionMember.IsDefined(GetType(ReadOnceAttribute), False)) Then
            Me.m_ValueHasBeenRead = False
        End If
        Me.GetValue()
    End Sub

    ''' <summary>
    ''' Return a string that represents the member.
    ''' </summary>
    Public Overrides Function ToString() As String
        ' Example: an AsnArray(7) member of ObjectPropertyCollection(Of DailySchedule) yields
        ' "<DisplayName>: ARRAY[7] OF DailySchedule".
        Dim memberInfo As MemberInfo = Me.DeclaringReflectionMember
        If memberInfo Is Nothing Then
            Return Me.Name
        End If
        Dim retval As String = Me.DisplayName & ": "
        If memberInfo.IsDefined(GetType(AsnSequenceOfAttribute), True) Then
            retval &= "SEQUENCE OF "
        ElseIf memberInfo.IsDefined(GetType(AsnArrayAttribute), True) Then
            retval &= "ARRAY[" & CStr(CType(memberInfo.GetCustomAttributes(GetType(AsnArrayAttribute), True)(0), AsnArrayAttribute).Size) & "] OF "
        End If

        ' Target type
        Dim valueType As Type = GetType(T)
        ' A non-array list is described by its first generic argument, not by the list type.
        If GetType(IList).IsAssignableFrom(valueType) AndAlso (Not valueType.IsArray) Then
            valueType = valueType.GetGenericArguments()(0)
        End If
        retval &= valueType.Name
        Return retval
    End Function

    ''' <summary>
    ''' Save the property
    ''' </summary>
    Public Overrides Sub Save(force As Boolean)
        ' A write to the device happens only for a StandardBacnetObject owner that is not
        ' read-only, and only when the value changed or force is True.
        If TypeOf Me.Owner Is StandardBacnetObject AndAlso (Not Me.IsReadOnly) Then
            If force OrElse Me.HasChanged Then
                CType(Me.Owner, StandardBacnetObject).WriteProperty(Me)
            End If
        End If
        ' The baseline is reset even when nothing was written, so for other owners Save just
        ' accepts the current value.
        Me.m_OldValue = Me.m_Value
    End Sub

    ''' <summary>
    ''' Cancel the property
    ''' </summary>
    Public Overrides Sub Cancel()
        ' Captured before the restore so that ValueChanged fires only when the value actually
        ' differed.
        Dim hasChanged As Boolean = Me.HasChanged
        Dim e As New PropertyValueChangedEventArgs(Me, Me.m_Value, Me.m_OldValue)
        Me.m_Value = Me.m_OldValue
        If hasChanged Then
            Me.OnValueChanged(e)
        End If
    End Sub

    ''' <summary>
    ''' Returns True if the value has been changed
    ''' </summary>
    Public Overrides Function HasChanged() As Boolean
        ' Uses Object.Equals, so boxed value types compare by value. Reference types depend on
        ' their own Equals.
        Return Not Object.Equals(Me.m_Value, Me.m_OldValue)
    End Function

End Class
