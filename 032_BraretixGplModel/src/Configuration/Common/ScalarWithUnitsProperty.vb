' Keeps a numeric scalar in base units in the inherited ScalarProperty storage, and shows it in a
' current display unit by converting on each read and write. The GetValue and SetValue overrides
' go through GetValueForUnit and SetValueFromUnit. These convert between m_BaseUnits and the
' requested unit only when both units are set. Setting Units either only changes how the stored
' number is read, or, with AutoConvert, rewrites the stored current and old values into the new
' unit and makes it the base. ChangeMeasurementSystem picks the group's SI or US base unit and
' assigns it through the Units setter, so FreezeUnits blocks both paths.
Imports System.Globalization

Imports Braretix.Network.Data
Imports Braretix.Network.Data.Units
Imports Braretix.Shared.Properties

Namespace Configuration.Common
    Public Class ScalarWithUnitsProperty
        Inherits ScalarProperty
        Implements IPropertyWithUnits, IChangeableMeasurementSystem

#Region "Variables"

        ''' <summary>
        ''' Unit in which the inherited storage holds the number; while Nothing, no conversion
        ''' happens anywhere.
        ''' </summary>
        Private m_BaseUnits As Units.Unit
        ''' <summary>
        ''' Display unit; while Nothing, values are read and written in base units unchanged.
        ''' </summary>
        Private m_CurrentUnits As Units.Unit
        ''' <summary>
        ''' When True, the Units setter and ChangeMeasurementSystem do nothing, but ResetUnits still
        ''' clears the current unit.
        ''' </summary>
        Private m_FreezeUnits As Boolean
        ''' <summary>
        ''' When True, a unit change rewrites the stored values into the new unit instead of
        ''' converting them on each read.
        ''' </summary>
        Private m_AutoConvert As Boolean

#End Region

#Region "IPropertyWithUnits Implementation"

        Public ReadOnly Property BaseUnits() As Unit Implements Braretix.Network.Data.IPropertyWithUnits.BaseUnits
            Get
                ' Falls back to the current unit so callers still get a unit when only one of the
                ' two has been set.
                If m_BaseUnits Is Nothing Then
                    Return m_CurrentUnits
                End If
                Return m_BaseUnits
            End Get
        End Property

        ''' <summary>
        ''' Reads and writes the raw stored number in base units, skipping the conversion done by
        ''' the GetValue and SetValue overrides.
        ''' </summary>
        Public Property BaseValue() As Double Implements Braretix.Network.Data.IPropertyWithUnits.BaseValue
            Get
                Return CType(MyBase.GetValue(), Double)
            End Get
            Set(ByVal value As Double)
                ' Store the value without Converting it
                MyBase.SetValue(value)
            End Set
        End Property

        Public Overridable Overloads ReadOnly Property FormattedValue() As String Implements Braretix.Network.Data.IPropertyWithUnits.FormattedValue
            Get
                ' Formats through the effective unit (current, else base); without any unit it
                ' falls back to the plain string of the value.
                If Not Units Is Nothing Then
                    Return Units.FormatValue(Value)
                End If
                Return GetValue().ToString()
            End Get
        End Property

        Public Property Units() As Unit Implements Braretix.Network.Data.IPropertyWithUnits.Units
            Get
                If m_CurrentUnits Is Nothing Then
                    Return m_BaseUnits
                End If
                Return m_CurrentUnits
            End Get
            Set(ByVal value As Unit)
                If Not m_FreezeUnits Then

                    ' Captured before m_CurrentUnits changes, because GetValue converts into the
                    ' current unit and the event must report the value as it looked in the old
                    ' unit.
                    Dim oldvalue As Double = CType(GetValue(), Double)
                    m_CurrentUnits = value

                    Dim temp As Double
                    ' Example: base metres, stored 2, switching to feet: the stored 2 is replaced
                    ' by 2 m expressed in feet and feet becomes the base, so later reads need no
                    ' conversion; without AutoConvert the stored 2 stays in metres and only reads
                    ' convert.
                    If m_AutoConvert Then
                        If Not m_BaseUnits Is Nothing Then
                            temp = m_BaseUnits.ConvertValue(CDbl(MyBase.GetValue()), m_CurrentUnits)
                            FastSetBaseValue(temp)
                            ' The old value is converted too, so the current and old values stay
                            ' in the same unit.
                            temp = m_BaseUnits.ConvertValue(CDbl(MyBase.GetOldValue()), m_CurrentUnits)
                            FastSetOldValue(temp)
                        End If
                        ' Runs even when there was no base unit, so the first unit assigned with
                        ' AutoConvert on becomes the base.
                        m_BaseUnits = m_CurrentUnits
                    End If

                    ' Raised on every unfrozen assignment, even when the new unit equals the old
                    ' one.
                    OnValueChanged(New PropertyValueChangedEventArgs(Me, oldvalue, GetValue()))

                End If
            End Set
        End Property

#End Region

        ''' <summary>
        ''' Get the value type of data contained in this property
        ''' </summary>
        Public Overrides ReadOnly Property ValueType() As System.Type
            Get
                Return GetType(Single)
            End Get
        End Property

        Public Property FreezeUnits() As Boolean Implements Braretix.Network.Data.IPropertyWithUnits.FreezeUnits
            Get
                Return m_FreezeUnits
            End Get
            Set(ByVal value As Boolean)
                m_FreezeUnits = value
            End Set
        End Property

        Public Property AutoConvert As Boolean
            Get
                Return m_AutoConvert
            End Get
            Set(value As Boolean)
                m_AutoConvert = value
            End Set
        End Property

        ' <summary>
        ' Initializes a new instance of the ScalarWithUnitsProperty class.
        ' </summary>
        ' <param name="owner">The owner of the property.</param>
        ' <param name="name">The name of the property.</param>
        Public Sub New(ByVal owner As Object, ByVal name As String, ByVal type As ScalarPropertyType)
            MyBase.New(owner, name, type)
        End Sub

        Public Sub New(ByVal owner As Object, ByVal name As String, ByVal type As ScalarPropertyType, ByVal baseUnits As Braretix.Network.Data.Units.EngineeringUnits)
            MyBase.New(owner, name, type)
            ' Resolves the EngineeringUnits member to its Unit object through UnitsManager.
            m_BaseUnits = Network.Data.Units.UnitsManager.GetUnit(baseUnits)
        End Sub
        Public Sub New(ByVal owner As Object, ByVal name As String, ByVal type As ScalarPropertyType, ByVal baseUnits As Braretix.Network.Data.Units.Unit)
            MyBase.New(owner, name, type)
            m_BaseUnits = baseUnits
        End Sub

        ''' <summary>
        ''' Ignores FreezeUnits and leaves the stored number alone; afterwards reads return base
        ''' units unconverted.
        ''' </summary>
        Public Overridable Sub ResetUnits() Implements Braretix.Network.Data.IPropertyWithUnits.ResetUnits
            Dim oldvalue As Double = CType(GetValue(), Double)
            m_CurrentUnits = Nothing
            OnValueChanged(New PropertyValueChangedEventArgs(Me, oldvalue, GetValue()))
        End Sub

        ''' <summary>
        ''' Get the value of the property.
        ''' </summary>
        ''' <returns>The value of the property.</returns>
        Protected Overrides Function GetValue() As Object
            Return GetValueForUnit(m_CurrentUnits)
        End Function

        ''' <summary>
        ''' Gets the value of the property in the given unit.
        ''' </summary>
        ''' <param name="unit">The unit to interpret the value with.</param>
        ''' <returns>The value of the property.</returns>
        Public Function GetValueForUnit(ByVal unit As Unit) As Object Implements IPropertyWithUnits.GetValueForUnit
            Dim temp As Double = CType(MyBase.GetValue(), Double)
            ' Both units are needed to convert; with no base unit the stored number comes back as
            ' is, in whatever unit is asked for.
            If Not unit Is Nothing AndAlso Not m_BaseUnits Is Nothing Then
                temp = m_BaseUnits.ConvertValue(temp, unit)
            End If
            Return temp
        End Function

        ''' <summary>
        ''' Sets the value of the property.
        ''' </summary>
        ''' <param name="value"></param>
        Protected Overrides Sub SetValue(ByVal value As Object)
            SetValueFromUnit(value, m_CurrentUnits)
        End Sub

        ''' <summary>
        ''' Sets the value of the property in the specified unit.
        ''' </summary>
        ''' <param name="value">The value to set the property with.</param>
        ''' <param name="unit">The unit to interpret the value with.</param>
        Public Sub SetValueFromUnit(ByVal value As Object, ByVal unit As Unit) Implements IPropertyWithUnits.SetValueFromUnit
            If Not unit Is Nothing AndAlso Not m_BaseUnits Is Nothing Then
                ' Parses with the invariant culture, so a string such as "1.5" is read the same on
                ' any machine locale; without both units the value goes to storage unparsed.
                value = Convert.ToDouble(value, CultureInfo.InvariantCulture)
                value = unit.ConvertValue(CDbl(value), m_BaseUnits)
            End If
            MyBase.SetValue(value)
        End Sub

        Public Overrides Sub FastSetValue(ByVal value As Object)
            ' Applies the same current-to-base conversion as SetValueFromUnit, but through the
            ' inherited fast setter.
            If Not m_CurrentUnits Is Nothing AndAlso Not m_BaseUnits Is Nothing Then
                value = m_CurrentUnits.ConvertValue(CDbl(value), m_BaseUnits)
            End If
            MyBase.FastSetValue(value)
        End Sub

        Public Sub FastSetBaseValue(ByVal value As Object) Implements IPropertyWithUnits.FastSetBaseValue
            ' Takes the value as already in base units; the Units setter relies on this after
            ' converting.
            MyBase.FastSetValue(value)
        End Sub

        Public Overridable Sub ChangeMeasurementSystem(ByVal newSystem As MeasurementSystem) Implements IChangeableMeasurementSystem.ChangeMeasurementSystem, IPropertyWithUnits.ChangeMeasurementSystem
            ' Si on peut changer d'units...
            If Not m_FreezeUnits AndAlso Not Units Is Nothing Then
                ' Example: a unit in the US system with newSystem Metric switches to the group's
                ' BaseSiUnit; a unit already in the target system, or a group with no base unit
                ' for it, is left unchanged.
                Dim group As UnitGroup = Units.Group
                If newSystem = MeasurementSystem.Metric AndAlso Not group.BaseSiUnit Is Nothing Then
                    ' Si le system de mesures actuel est celui en US...
                    If Units.MeasurementSystem <> newSystem Then
                        ' Goes through the Units setter, so AutoConvert and the change event apply
                        ' as for any other unit change.
                        Units = group.BaseSiUnit
                    End If
                ElseIf newSystem = MeasurementSystem.US AndAlso Not group.BaseUsUnit Is Nothing Then
                    ' Si le system de mesures actuel est celui en SI...
                    If Units.MeasurementSystem <> newSystem Then
                        Units = group.BaseUsUnit
                    End If
                End If
            End If
        End Sub

        ''' <summary>
        ''' Set the Units of the property.
        ''' </summary>
        ''' <param name="units">The units to set</param>
        Public Sub SetBaseUnits(ByVal units As Unit) Implements IPropertyWithUnits.SetBaseUnits
            ' Replaces the base unit without converting the stored number, so the same number is
            ' then read as being in the new unit.
            m_BaseUnits = units
        End Sub
    End Class
End Namespace
