' Holds a strongly typed value for an ObjectProperty and manages its lifecycle: lazy loading from
' an owner implementing IObjectPropertyValueHandler, conversion and validation on set, change
' events, and a baseline that HasChanged compares against and Cancel restores. SetValue converts,
' validates and raises a cancellable ValueChanging event, but leaves the baseline alone, so the
' change stays pending. FastSetValue skips validation and the changing event, and moves the
' baseline to the new value. Save writes through the owner and then takes a new baseline. List
' values are tracked by a snapshot of their items, because the list instance may be edited in
' place.
Option Explicit On
Option Strict On
Option Infer Off

#Region " Imports "

Imports System.Collections.Generic
Imports System.Globalization
Imports System.Reflection

#End Region

Namespace Properties
    ''' <typeparam name="T">type of this property's value</typeparam>
    Public Class GenericProperty(Of T)
        Inherits ObjectProperty

#Region " Fields "

        Private m_Value As T
        ''' <summary>
        ''' Baseline value. For list types it can be the same instance as m_Value, which is why the
        ''' items are also snapshotted separately.
        ''' </summary>
        Private m_OldValue As T
        ''' <summary>
        ''' Copy of the list items taken at backup time. It is Nothing when the backed-up list was
        ''' Nothing.
        ''' </summary>
        Private m_OldValueItems As List(Of Object)
        ''' <summary>
        ''' Once True, GetValue stops asking the owner for the value. A successful owner read,
        ''' FastSetValue and an accepted SetValue set it, and RefreshValue clears it.
        ''' </summary>
        Private m_ValueHasBeenRead As Boolean

#End Region

#Region " Properties "

        Public Shadows Property Value() As T
            Get
                Return CType(Me.GetValue(), T)
            End Get
            Set(ByVal newValue As T)
                Me.SetValue(newValue)
            End Set
        End Property

        Public Shadows ReadOnly Property DefaultValue() As T
            Get
                Return CType(MyBase.DefaultValue, T)
            End Get
        End Property

        Public Overrides ReadOnly Property ValueType() As System.Type
            Get
                Return GetType(T)
            End Get
        End Property

#End Region

#Region " Constructors "

        Public Sub New(ByVal owner As Object, ByVal name As String)
            MyBase.New(owner, name)
        End Sub

        Public Sub New(ByVal owner As Object, ByVal name As String, ByVal value As T)
            MyBase.New(owner, name)
            ' FastSetValue makes the initial value the baseline, so a new property reports no
            ' change. It also marks the value as read, so the owner is never asked for it, and it
            ' raises ValueChanged only when the value differs from the type's default.
            Me.FastSetValue(value)
        End Sub

#End Region

#Region " Methods "

        ''' <summary>
        ''' Validators run in order, each one receiving the previous one's result, so a validator
        ''' can coerce the value as well as reject it.
        ''' </summary>
        Protected Overridable Function ValidateValue(ByVal value As T) As T
            If Me.IsReadOnly Then
                Throw New InvalidOperationException(String.Format("The property ""{0}"" of the object ""{1}"" is readonly.", Me.DisplayName, Me.Owner.GetType()))
            End If

            Dim validators As List(Of ValidatorAttribute) = Me.GetAttributes(Of ValidatorAttribute)(True)
            Dim validator As ValidatorAttribute
            For Each validator In validators
                value = CType(validator.Validate(Me, value), T)
            Next

            Return value
        End Function

        ''' <summary>
        ''' Gets this property's value
        ''' </summary>
        ''' <remarks>This method will read this property's value from the Owner object if needed (see IObjectPropertyValueHandler.ReadPropertyValue)</remarks>
        Protected Overrides Function GetValue() As Object
            If Not m_ValueHasBeenRead AndAlso TypeOf Me.Owner Is IObjectPropertyValueHandler Then
                GetValueFromOwner()
            End If

            Return m_Value
        End Function

        Protected Overridable Sub GetValueFromOwner()
            DirectCast(Me.Owner, IObjectPropertyValueHandler).ReadPropertyValue(Me)
            ' The flag is set after the owner call, so an exception there leaves it False and the
            ' next GetValue tries again.
            m_ValueHasBeenRead = True
        End Sub

        ''' <summary>
        ''' Sets this property's value
        ''' </summary>
        ''' <remarks>
        ''' The value should pass the ValidateValue method before being set.  Also if the value has changed, this method will fire
        ''' the ValueChanging and ValueChanged events.
        ''' </remarks>
        Protected Overrides Sub SetValue(ByVal value As Object)
            ' Conversion failures are swallowed here, and the value is passed on as given.
            value = ConvertValue(value, False)

            ' Validation is skipped only when the owner implements IPropertyValidationHandler and
            ' has its validators disabled.
            If TypeOf Me.Owner IsNot IPropertyValidationHandler OrElse DirectCast(Me.Owner, IPropertyValidationHandler).PropertyValidatorsEnabled Then
                value = ValidateValue(CType(value, T))
            End If

            ' The comparison uses the field directly, so an equal value raises no events and
            ' triggers no save.
            If Not Object.Equals(value, m_Value) Then
                Dim e As New PropertyValueChangingEventArgs(Me, m_Value, value)
                OnValueChanging(e)

                ' A handler may cancel the change. The stored value then stays as it was, and
                ' ValueChangeCancelled reports the rejected value.
                If Not e.Cancel Then
                    ' The baseline is not updated here, so HasChanged keeps reporting this value
                    ' until Save takes a new baseline or Cancel restores the old one.
                    m_Value = CType(value, T)
                    m_ValueHasBeenRead = True
                    OnValueChanged(New PropertyValueChangedEventArgs(Me, e.CurrentValue, m_Value))

                    If Me.HasAttribute(Of AutoSavePropertyAttribute)(True, True) Then
                        ' With AutoSavePropertyAttribute present, Save writes through the owner at
                        ' once and takes the new value as the baseline.
                        Save()
                    End If
                Else
                    OnValueChangeCancelled(New PropertyValueChangeCancelledEventArgs(Me, m_Value, value))
                End If
            End If
        End Sub

        Public Overrides Sub FastSetValue(ByVal value As System.Object)
            value = ConvertValue(value, False)

            Dim valueChanged As Boolean = Not Object.Equals(value, m_Value)

            Dim e As New PropertyValueChangedEventArgs(Me, m_Value, value)

            m_Value = CType(value, T)
            m_ValueHasBeenRead = True

            If valueChanged Then
                ' Because the baseline moves, a value set this way is not reported by HasChanged
                ' and is not undone by Cancel.
                Me.BackupValue()
                OnValueChanged(e)

                If Me.HasAttribute(Of AutoSavePropertyAttribute)(True, True) Then
                    Save()
                End If
            End If
        End Sub

        Public Overrides Sub RefreshValue()
            ' Without a declaring reflection member, or when that member carries
            ' ReadOnceAttribute, the value is not reloaded from the owner.
            If Me.DeclaringReflectionMember IsNot Nothing AndAlso Not Me.DeclaringReflectionMember.IsDefined(GetType(ReadOnceAttribute), False) Then
                m_ValueHasBeenRead = False
            End If
        End Sub

        Protected Overridable Sub BackupValue()
            m_OldValue = m_Value

            ' Example: a list holding 1 and 2 is backed up, then 3 is added in place. m_OldValue
            ' changes too, because it is the same instance, but m_OldValueItems still holds 1 and
            ' 2.
            If GetType(System.Collections.IList).IsAssignableFrom(Me.ValueType) Then
                If m_Value IsNot Nothing Then
                    m_OldValueItems = New List(Of Object)
                    Dim item As Object
                    Dim list As System.Collections.IList = DirectCast(DirectCast(m_Value, Object), System.Collections.IList)
                    For Each item In list
                        m_OldValueItems.Add(item)
                    Next
                Else
                    m_OldValueItems = Nothing
                End If
            End If
        End Sub

        Protected Overridable Sub RestoreValue()
            m_Value = m_OldValue

            If GetType(System.Collections.IList).IsAssignableFrom(Me.ValueType) AndAlso m_Value IsNot Nothing Then
                Dim list As System.Collections.IList = DirectCast(DirectCast(m_Value, Object), System.Collections.IList)
                ' The list is refilled in place rather than replaced, so anyone holding the
                ' instance sees the restored items.
                list.Clear()

                If m_OldValueItems IsNot Nothing Then
                    Dim item As Object
                    For Each item In m_OldValueItems
                        list.Add(item)
                    Next
                End If
            End If
        End Sub

        Public Overrides Sub Save(force As Boolean)
            Dim valueHandler As IObjectPropertyValueHandler = TryCast(Me.Owner, IObjectPropertyValueHandler)
            If valueHandler IsNot Nothing Then
                ' The owner persists the value before the baseline is taken, so an exception there
                ' leaves the change pending.
                valueHandler.SaveValue(Me)
            End If

            BackupValue()

            Dim cancellable As ICancellableState = TryCast(m_Value, ICancellableState)
            If cancellable IsNot Nothing Then
                ' A value with its own cancellable state commits that state too, which keeps
                ' HasChanged and Cancel consistent for nested changes.
                cancellable.Save()
            End If
        End Sub

        Public Overrides Sub Cancel()
            ' This must be measured before RestoreValue, because after restoring the value would
            ' only be compared with the baseline it came from.
            Dim valueChanged As Boolean = Me.HasChanged
            Dim e As PropertyValueChangedEventArgs
            ' The args are built before restoring, so they capture the pending value. For lists,
            ' the item-level variant carries both the current list and the snapshot items.
            If GetType(System.Collections.IList).IsAssignableFrom(Me.ValueType) Then
                e = New PropertyValueItemsChangedEventArgs(Me, DirectCast(DirectCast(m_Value, Object), System.Collections.IList), TryCast(m_Value, System.Collections.IList), DirectCast(DirectCast(m_OldValue, Object), System.Collections.IList), m_OldValueItems)
            Else
                e = New PropertyValueChangedEventArgs(Me, m_Value, m_OldValue)
            End If

            Me.RestoreValue()

            Dim cancellable As ICancellableState = TryCast(m_Value, ICancellableState)
            If cancellable IsNot Nothing Then
                cancellable.Cancel()
            End If

            If valueChanged Then
                OnValueChanged(e)
            End If
        End Sub

        Public Overrides Function HasChanged() As Boolean
            If GetType(System.Collections.IList).IsAssignableFrom(Me.ValueType) Then
                ' For lists: Nothing on both sides means unchanged, Nothing on one side means
                ' changed, and otherwise the snapshot items are compared with the current items.
                If m_OldValue Is Nothing AndAlso m_Value Is Nothing Then
                    Return False
                ElseIf m_OldValue Is Nothing OrElse m_Value Is Nothing Then
                    Return True
                ElseIf Not Tools.CollectionTools.ListsEqual(m_OldValueItems, DirectCast(DirectCast(m_Value, Object), System.Collections.IList)) Then
                    Return True
                End If
            ElseIf Not Object.Equals(m_Value, m_OldValue) Then
                Return True
            End If

            ' Even when the value itself is equal, pending changes inside a cancellable value
            ' count as a change.
            Dim cancellable As ICancellableState = TryCast(m_Value, ICancellableState)
            If cancellable IsNot Nothing AndAlso cancellable.HasChanged Then
                Return True
            End If

            Return False
        End Function

        Protected Function ConvertValue(value As Object, throwException As Boolean) As T
            Try
                If value IsNot Nothing AndAlso Me.ValueType.IsEnum Then
                    ' Enums are parsed from the value's string form, so names and numbers both
                    ' work. Example: 2 becomes the enum value 2, and "Red" becomes the member
                    ' named Red.
                    value = [Enum].Parse(Me.ValueType, value.ToString())
                ElseIf TypeOf value Is IConvertible Then
                    ' An empty string for a reference type other than String or Object becomes
                    ' Nothing, without any conversion attempt.
                    If TypeOf value Is String AndAlso String.IsNullOrEmpty(CStr(value)) AndAlso ValueType IsNot GetType(String) AndAlso ValueType IsNot GetType(Object) AndAlso ValueType.IsClass Then
                        value = Nothing
                    Else
                        value = DirectCast(value, IConvertible).ToType(Me.ValueType, CultureInfo.InvariantCulture)
                    End If
                End If
            Catch ex As Exception When Not throwException
            End Try

            ' With throwException False and a failed conversion, the original value reaches this
            ' cast unchanged.
            Return CType(value, T)
        End Function

        Protected Overrides Function GetStringValueForXml() As String
            If Me.HasAttribute(Of NumericRepresentationAttribute)() Then
                ' The value must be convertible to Int64. Example: 10 is written as "1010" in
                ' binary, and 255 as "FF" in hexadecimal.
                Dim v As Long = DirectCast(Me.Value, IConvertible).ToInt64(CultureInfo.InvariantCulture)
                Select Case Me.GetAttribute(Of NumericRepresentationAttribute)().Representation
                    Case NumericRepresentation.Binary
                        Return Convert.ToString(v, 2)

                    Case NumericRepresentation.Hexadecimal
                        Return Convert.ToString(v, 16).ToUpper()

                    Case Else
                        Return MyBase.GetStringValueForXml()
                End Select
            Else
                Return MyBase.GetStringValueForXml()
            End If
        End Function

        Protected Overrides Sub SetStringValueFromXml(ByVal value As String)
            If Me.HasAttribute(Of NumericRepresentationAttribute)() Then
                Select Case Me.GetAttribute(Of NumericRepresentationAttribute)().Representation
                    Case NumericRepresentation.Binary
                        ' Parses back the form written by GetStringValueForXml. Example: "FF" in
                        ' hexadecimal gives 255, which is then converted to T. FastSetValue makes
                        ' the result the baseline without validation.
                        Me.FastSetValue(Convert.ChangeType(Convert.ToInt64(value, 2), GetType(T)))

                    Case NumericRepresentation.Hexadecimal
                        Me.FastSetValue(Convert.ChangeType(Convert.ToInt64(value, 16), GetType(T)))

                    Case Else
                        MyBase.SetStringValueFromXml(value)
                End Select
            Else
                MyBase.SetStringValueFromXml(value)
            End If
        End Sub

#End Region

    End Class
End Namespace
