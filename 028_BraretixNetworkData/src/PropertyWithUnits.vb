Imports Braretix.Network.Data.Units
Imports Braretix.Shared.Properties
Imports System.Globalization
Imports System.Runtime.Serialization

''' <summary>
''' The stored value is always in base units. Value reads and writes in the current Units and
''' converts on each access, so T must convert to Double.
''' </summary>
Public Class PropertyWithUnits(Of T)
    Inherits GenericProperty(Of T)
    Implements IPropertyWithUnits


    Public Overridable ReadOnly Property FormattedValue As String Implements IPropertyWithUnits.FormattedValue
        Get
            If Units IsNot Nothing Then
                Return Units.FormatValue(CDbl(CObj(Value)))
            Else
                Return GetValue().ToString()
            End If
        End Get
    End Property

    Private m_BaseUnits As Unit
    Private m_CurrentUnits As Unit
    Private m_FreezeUnits As Boolean

    Public ReadOnly Property BaseUnits() As Unit Implements IPropertyWithUnits.BaseUnits
        Get
            ' Base units resolve in this order: the explicit base, then the owner's units when
            ' it is an IUnitsHolder, then the current units.
            If m_BaseUnits IsNot Nothing Then Return m_BaseUnits

            If TypeOf Owner Is IUnitsHolder Then Return DirectCast(Owner, IUnitsHolder).Units

            Return m_CurrentUnits
        End Get
    End Property


    Public Property Units() As Unit Implements IPropertyWithUnits.Units
        Get
            ' With no current units chosen, values are shown in the base units.
            If m_CurrentUnits Is Nothing Then Return BaseUnits
            Return m_CurrentUnits

        End Get
        Set(ByVal value As Unit)
            ' While frozen, assignments are silently ignored.
            If (FreezeUnits) Then Return
            ' Only the displayed value changes here, not the stored base value, so it is
            ' captured before the switch.
            Dim oldValue As T = GetValue()

            m_CurrentUnits = value
            'CLOrc0002897
            'Fix the CL display of property. The CL does not support correctly the folder propertyChanged event and will not refresh his properties unless
            'the same property is being forwarded.
            OnValueChanged(New Braretix.Shared.Properties.PropertyValueChangedEventArgs(Me, oldValue, GetValue()))
        End Set
    End Property

    Public Property BaseValue As Double Implements IPropertyWithUnits.BaseValue
        Get
            ' Bypasses unit conversion and reads the stored base value.
            Return CDbl(MyBase.GetValue)
        End Get

        Set(value As Double)
            MyBase.SetValue(value)
        End Set
    End Property

    ''' <summary>
    '''     Determines if the units of the parameter should be frozen or not.
    ''' </summary>
    Public Property FreezeUnits() As Boolean Implements IPropertyWithUnits.FreezeUnits
        Get
            Return m_FreezeUnits
        End Get

        Set(ByVal value As Boolean)
            m_FreezeUnits = value
        End Set
    End Property


    Public Sub New(ByVal owner As Object, ByVal name As String)
        MyBase.New(owner, name)
    End Sub

    Public Sub New(ByVal owner As Object, ByVal name As String, ByVal baseUnits As EngineeringUnits)
        MyBase.New(owner, name)
        Me.m_BaseUnits = UnitsManager.GetUnit(baseUnits)
    End Sub

    Public Sub New(owner As Object, name As String, baseUnits As Unit)
        MyBase.New(owner, name)
        Me.m_BaseUnits = baseUnits

    End Sub


    Public Sub ResetUnits() Implements IPropertyWithUnits.ResetUnits
        Dim oldValue As T = GetValue()

        m_CurrentUnits = Nothing
        OnValueChanged(New Braretix.Shared.Properties.PropertyValueChangedEventArgs(Me, oldValue, GetValue()))
    End Sub

    Protected Overrides Function GetValue() As Object
        Dim value As Double = CDbl(MyBase.GetValue())

        ' Example: with a base unit of scale 1 and offset 0 and a current unit of scale 0.5
        ' and offset 0, a stored 10 reads as 20.
        If m_CurrentUnits IsNot Nothing AndAlso BaseUnits IsNot Nothing Then
            value = BaseUnits.ConvertValue(value, m_CurrentUnits)
        End If

        Return value
    End Function

    Protected Overrides Sub SetValue(ByVal value As Object)
        ' First converts the input to T, then applies the inverse of the conversion in
        ' GetValue.
        value = Me.ConvertValue(value, False)

        If (m_CurrentUnits IsNot Nothing AndAlso BaseUnits IsNot Nothing) Then
            value = m_CurrentUnits.ConvertValue(CDbl(value), BaseUnits)
        End If
        MyBase.SetValue(value)
    End Sub

    ''' <summary>
    ''' Stores a value already in base units, without conversion or notification.
    ''' </summary>
    Public Sub FastSetBaseValue(ByVal value As Object) Implements IPropertyWithUnits.FastSetBaseValue
        MyBase.FastSetValue(value)
    End Sub

    ''' <summary>
    ''' Gets the stored base value converted to the given unit.
    ''' </summary>
    Public Function GetValueForUnit(ByVal unit As Unit) As Object Implements IPropertyWithUnits.GetValueForUnit
        Dim value As Double = CDbl(MyBase.GetValue())
        If unit IsNot Nothing AndAlso BaseUnits IsNot Nothing Then
            value = BaseUnits.ConvertValue(value, unit)
        End If
        Return value
    End Function

    ''' <summary>
    ''' Stores a value given in the given unit, converted to base units.
    ''' </summary>
    Public Sub SetValueFromUnit(ByVal value As Object, ByVal unit As Unit) Implements IPropertyWithUnits.SetValueFromUnit
        value = Me.ConvertValue(value, False)
        If unit IsNot Nothing AndAlso BaseUnits IsNot Nothing Then
            value = unit.ConvertValue(CDbl(value), BaseUnits)
        End If
        MyBase.SetValue(value)
    End Sub

    Public Overrides Sub FastSetValue(ByVal value As Object)
        ' Must match SetValue, so both paths store base units.
        value = Me.ConvertValue(value, False)

        If (m_CurrentUnits IsNot Nothing AndAlso BaseUnits IsNot Nothing) Then
            value = m_CurrentUnits.ConvertValue(CDbl(value), BaseUnits)
        End If
        MyBase.FastSetValue(value)
    End Sub


    Public Overridable Sub ChangeMeasurementSystem(ByVal newSystem As MeasurementSystem) Implements IPropertyWithUnits.ChangeMeasurementSystem
        ' Frozen or unitless properties keep their units. If the group has no base unit for
        ' the target system, nothing changes.
        If FreezeUnits Then Return
        If Me.Units Is Nothing Then Return

        Dim usedGroup As UnitGroup = Me.Units.Group

        'Find the base unit of the new system
        If newSystem = MeasurementSystem.Metric AndAlso usedGroup.BaseSiUnit IsNot Nothing Then
            'keep unit but find new group version
            'the group mapping SHOULD be 1-1
            'Find the corresponding unit of the new system in the target group
            If Me.Units.MeasurementSystem <> newSystem Then Me.Units = usedGroup.BaseSiUnit
            Return
        End If

        'US Unit
        If newSystem = MeasurementSystem.US AndAlso usedGroup.BaseUsUnit IsNot Nothing Then
            If Me.Units.MeasurementSystem = newSystem Then Return

            'Find the corresponding unit of the new system in the target group
            Me.Units = usedGroup.BaseUsUnit
            Return
        End If
    End Sub

    ''' <summary>
    ''' Defines the base unit for this movable property.
    ''' </summary>
    Public Sub SetBaseUnits(ByVal units As Unit) Implements IPropertyWithUnits.SetBaseUnits
        Dim previousBaseUnits As Unit = m_BaseUnits
        m_BaseUnits = units
        If FreezeUnits Then
            ' Value is read before the current units change, so the event carries the old
            ' displayed value.
            Dim oldValue As T = Value

            m_CurrentUnits = m_BaseUnits
            OnValueChanged(New Braretix.Shared.Properties.PropertyValueChangedEventArgs(Me, oldValue, Value))
        Else
            If m_CurrentUnits IsNot Nothing AndAlso units IsNot Nothing AndAlso previousBaseUnits IsNot Nothing AndAlso units.Group Is previousBaseUnits.Group Then
                ' Assigning Units to itself re-raises the value-changed event without changing
                ' the units.
                Me.Units = Me.Units
            Else
                Me.Units = BaseUnits
            End If
        End If
    End Sub

    ''' <summary>
    ''' Saved as the base value, so the file is the same whatever units were selected.
    ''' </summary>
    Public Overrides Sub Serialize(ByVal info As System.Runtime.Serialization.SerializationInfo)
        'Do not use the default value of getvalue, since it does not represent the properly formatted value
        info.AddValue(Name, BaseValue)
    End Sub

    Public Overrides Sub Deserialize(ByVal info As System.Runtime.Serialization.SerializationInfo)
        Dim value As Object = Nothing

        If Braretix.Shared.Serialization.SerializationTools.TryGetElementInSerializationInfo(info, Name, value) Then
            ' The stored value is already in base units, so the base setter is used to skip
            ' unit conversion.
            MyBase.FastSetValue(value)
            Save()
        End If
    End Sub

    Protected Overrides Function GetStringValueForXml() As String
        'Do not use the XML value of getvalue, since it does not represent the properly formatted value
        Return System.Convert.ToString(BaseValue, CultureInfo.InvariantCulture)
    End Function

    Protected Overrides Sub SetStringValueFromXml(ByVal value As String)
        ' The XML text is already in base units, so no conversion is applied.
        MyBase.FastSetValue(value)
        Save()
    End Sub


    ''' <summary>
    ''' Validates the property
    ''' </summary>
    Public Overrides Sub Validate()
        Dim validators As List(Of ValidatorAttribute) = GetAttributes(Of ValidatorAttribute)(True)
        ' Validators see and return the base value. It is written back only when a validator
        ' changed it.
        Dim currentValue As Object = BaseValue

        'Do not pass units-related data to validators
        For Each validator As ValidatorAttribute In validators
            currentValue = validator.Validate(Me, currentValue)
        Next

        'Only fo the assignation if it has at least one validator
        If Not Object.Equals(BaseValue, currentValue) Then BaseValue = CDbl(currentValue)
    End Sub
End Class
