Imports Braretix.Network.Data.Units
Imports Braretix.Shared.Properties

''' <summary>
''' Represents a generic bacnet property with units
''' </summary>
Public Class GenericBacnetPropertyWithUnits(Of T)
    Inherits GenericBacnetProperty(Of T)
    Implements IPropertyWithUnits

    ''' <summary>
    ''' Represents the unit factory in SI or US. 
    ''' </summary>
    Dim m_BaseUnits As Unit
    ''' <summary>
    ''' Represents the unit factory that are currently displayed. 
    ''' </summary>
    Private m_CurrentUnits As Unit
    ''' <summary>
    ''' Blocks the Units setter and ChangeMeasurementSystem. It does not block ResetUnits or
    ''' SetBaseUnits.
    ''' </summary>
    Private m_FreezeUnits As Boolean

    ''' <summary>
    ''' Gets the formmated value.
    ''' </summary>
    Public Overridable ReadOnly Property FormattedValue As String Implements IPropertyWithUnits.FormattedValue
        Get
            ' Value goes through the overridden GetValue, so the number is formatted in
            ' display units.
            If Me.Units IsNot Nothing Then
                Return Me.Units.FormatValue(CDbl(CObj(Me.Value)))
            Else
                Return Me.GetValue.ToString
            End If
        End Get
    End Property

    ''' <summary>
    ''' Returns the base units of the value.
    ''' </summary>
    Public ReadOnly Property BaseUnits As Unit Implements IPropertyWithUnits.BaseUnits
        Get
            ' Precedence: explicit base units, then the owner's units, then the current
            ' display units.
            If Me.m_BaseUnits IsNot Nothing Then
                Return Me.m_BaseUnits
            ElseIf TypeOf Me.Owner Is IUnitsHolder Then
                Return CType(Me.Owner, IUnitsHolder).Units
            Else
                Return Me.m_CurrentUnits
            End If
        End Get
    End Property

    ''' <summary>
    ''' Gets or sets the unit being displayed.
    ''' </summary>
    Public Property Units As Unit Implements IPropertyWithUnits.Units
        Get
            ' With no display units set, values are shown in base units and no conversion
            ' takes place.
            If Me.m_CurrentUnits Is Nothing Then
                Return Me.BaseUnits
            Else
                Return Me.m_CurrentUnits
            End If
        End Get
        Set(ByVal value As Unit)
            ' The stored value is unchanged. The event reports the same quantity before and
            ' after, in the old and in the new display units.
            If Not Me.FreezeUnits Then
                '' Get the previous value
                Dim oldValue As T = CType(Me.GetValue(), T)

                '' Set the new units
                Me.m_CurrentUnits = value

                '' Raise the ValueChanged event
                Me.OnValueChanged(New PropertyValueChangedEventArgs(Me, oldValue, Me.GetValue()))
            End If
        End Set
    End Property

    ''' <summary>
    ''' PrimitiveType derives from this, so a Double-backed property maps to the Single
    ''' primitive type while storage stays Double.
    ''' </summary>
    Public Overrides ReadOnly Property ValueType As Type
        Get
            Dim bacType As Type = GetType(T)
            If bacType Is GetType(Double) Then
                Return GetType(Single)
            Else
                Return bacType
            End If
        End Get
    End Property

    ''' <summary>
    ''' Bypasses display-unit conversion both ways. Validation and change events still apply.
    ''' </summary>
    Public Property BaseValue As Double Implements IPropertyWithUnits.BaseValue
        Get
            Return CDbl(MyBase.GetValue)
        End Get
        Set(ByVal value As Double)
            MyBase.SetValue(value)
        End Set
    End Property

    Public Property FreezeUnits As Boolean Implements IPropertyWithUnits.FreezeUnits
        Get
            Return Me.m_FreezeUnits
        End Get
        Set(ByVal value As Boolean)
            Me.m_FreezeUnits = value
        End Set
    End Property

    '' Constructors 
    Public Sub New(owner As Object, name As String)
        MyBase.New(owner, name)
    End Sub

    Public Sub New(owner As Object, name As String, baseUnits As EngineeringUnits)
        MyBase.New(owner, name)
        Me.m_BaseUnits = UnitsManager.GetUnit(baseUnits)
    End Sub

    Public Sub New(owner As Object, name As String, baseUnits As Unit)
        MyBase.New(owner, name)
        Me.m_BaseUnits = baseUnits
    End Sub

    ''' <summary>
    ''' Reset the current unit to the base unit.
    ''' </summary>
    Public Sub ResetUnits() Implements IPropertyWithUnits.ResetUnits
        '' Get the previous value
        Dim oldValue As T = CType(Me.GetValue(), T)

        '' Set the new units
        Me.m_CurrentUnits = Nothing

        '' Raise the ValueChanged event
        Me.OnValueChanged(New PropertyValueChangedEventArgs(Me, oldValue, Me.GetValue()))
    End Sub

    ''' <summary>
    ''' Storage is in base units and the return value is in display units. The result is always
    ''' a boxed Double, so T must convert with CDbl.
    ''' </summary>
    Protected Overrides Function GetValue() As Object
        Dim value As Double = CDbl(MyBase.GetValue)
        If (Me.m_CurrentUnits IsNot Nothing) AndAlso (Me.BaseUnits IsNot Nothing) Then
            value = Me.BaseUnits.ConvertValue(value, Me.m_CurrentUnits)
        End If
        Return value
    End Function

    ''' <summary>
    ''' Set the property with the correct units
    ''' </summary>
    Protected Overrides Sub SetValue(value As Object)
        ' This is the inverse of GetValue. Incoming values are in display units and are
        ' converted back to base units before storing.
        If (Me.m_CurrentUnits IsNot Nothing) AndAlso (Me.BaseUnits IsNot Nothing) Then
            value = Me.m_CurrentUnits.ConvertValue(CDbl(value), Me.BaseUnits)
        End If
        MyBase.SetValue(value)
    End Sub

    Public Overrides Sub FastSetValue(value As Object)
        ' FastSetValue values are also taken in display units.
        If (Me.m_CurrentUnits IsNot Nothing) AndAlso (Me.BaseUnits IsNot Nothing) Then
            value = Me.m_CurrentUnits.ConvertValue(CDbl(value), Me.BaseUnits)
        End If

        MyBase.FastSetValue(value)
    End Sub

    ''' <summary>
    ''' Stores a value already in base units, without conversion.
    ''' </summary>
    Public Sub FastSetBaseValue(value As Object) Implements IPropertyWithUnits.FastSetBaseValue
        MyBase.FastSetValue(value)
    End Sub

    ''' <summary>
    ''' Gets the stored base value converted to the given unit.
    ''' </summary>
    Public Function GetValueForUnit(unit As Unit) As Object Implements IPropertyWithUnits.GetValueForUnit
        Dim value As Double = CDbl(MyBase.GetValue)
        If (unit IsNot Nothing) AndAlso (Me.BaseUnits IsNot Nothing) Then
            value = Me.BaseUnits.ConvertValue(value, unit)
        End If
        Return value
    End Function

    ''' <summary>
    ''' Stores a value given in the given unit, converted to base units.
    ''' </summary>
    Public Sub SetValueFromUnit(value As Object, unit As Unit) Implements IPropertyWithUnits.SetValueFromUnit
        If (unit IsNot Nothing) AndAlso (Me.BaseUnits IsNot Nothing) Then
            value = unit.ConvertValue(CDbl(value), Me.BaseUnits)
        End If
        MyBase.SetValue(value)
    End Sub

    ''' <summary>
    '''Change the property to either SI or US (depending on the Measurement system). 
    ''' </summary>
    Public Overridable Sub ChangeMeasurementSystem(ByVal newSystem As MeasurementSystem) Implements IPropertyWithUnits.ChangeMeasurementSystem
        ' Nothing happens when units are frozen or missing, when the group has no base unit
        ' for the target system, or when the units are already in that system.
        If (Not Me.FreezeUnits) AndAlso (Me.Units IsNot Nothing) Then
            Dim uGroup As UnitGroup = Me.Units.Group

            If (newSystem = MeasurementSystem.Metric) AndAlso (uGroup.BaseSiUnit IsNot Nothing) Then
                If Me.Units.MeasurementSystem <> newSystem Then
                    Me.Units = uGroup.BaseSiUnit
                End If
            ElseIf (newSystem = MeasurementSystem.US) AndAlso (uGroup.BaseUsUnit IsNot Nothing) Then
                If Me.Units.MeasurementSystem <> newSystem Then
                    Me.Units = uGroup.BaseUsUnit
                End If
            End If
        End If
    End Sub

    ''' <summary>
    '''  Set the units which which the value is the base units.
    ''' </summary>
    ''' <param name="units">The base units.</param>
    Public Sub SetBaseUnits(units As Unit) Implements IPropertyWithUnits.SetBaseUnits
        Dim previousBaseUnits As Unit = Me.BaseUnits

        '' Set the base units
        Me.m_BaseUnits = units

        ' A frozen property with display units is pinned to the new base units, which bypasses
        ' FreezeUnits. Otherwise the Units setter raises ValueChanged, and that setter does
        ' nothing while units are frozen.
        If Me.FreezeUnits AndAlso (Me.m_CurrentUnits IsNot Nothing) Then
            '' Get the previous value
            Dim oldValue As T = CType(Me.Value, T)

            '' Reset the displayed units.  This will cause the displayed value to be converted.
            Me.m_CurrentUnits = Me.BaseUnits

            '' Raise the ValueChanged
            Me.NotifyPropertyValueChanged(Me, New PropertyValueChangedEventArgs(Me, oldValue, Me.Value))
        ElseIf (Me.m_CurrentUnits IsNot Nothing) AndAlso (units IsNot Nothing) AndAlso (previousBaseUnits IsNot Nothing) AndAlso (units.Group Is previousBaseUnits.Group) Then
            '' Trigger the setter to convert to the current display units
            Me.Units = Me.Units
        Else
            '' Reset the displayed units.  This will reset the converted value to the original value.
            Me.Units = Me.BaseUnits
        End If
    End Sub
End Class
