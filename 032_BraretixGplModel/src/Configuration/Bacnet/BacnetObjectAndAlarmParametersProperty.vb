' Extends BACnet object parameters with alarm parameters and implements the alarm provider
' interface. AlarmParameters is a registered child element. The enabled flag is a separate
' BooleanProperty that is never added as an element. Its value is recomputed from the owning
' resource every time AlarmEnable is read.
Option Explicit On
Option Strict Off
Option Infer Off

Imports Braretix.Network.Data.Bacnet
Imports Braretix.Gpl.Model.Basic
Imports Braretix.Gpl.Model.Binding
Imports Braretix.Shared

Namespace Configuration.Bacnet

    ''' <summary>
    ''' Represent an object properties and alarm parameters.
    ''' </summary>
    Public Class BacnetObjectAndAlarmParametersProperty
        Inherits BacnetObjectParametersProperty
        Implements IBacnetAlarmParametersProvider


#Region "Fields"

        ''' <summary>
        ''' Not registered with AddNewElement; it only carries the value computed by
        ''' AlarmEnableValue.
        ''' </summary>
        Private m_Enabled As BooleanProperty


#End Region

#Region " Properties "

        ''' <summary>
        ''' Gets the alarm parameters
        ''' </summary>
        Public ReadOnly Property AlarmParameters() As BacnetAlarmParametersProperty Implements IBacnetAlarmParametersProvider.AlarmParameters
            Get
                Return DirectCast(GetElement("AlarmParameters"), BacnetAlarmParametersProperty)
            End Get
        End Property

        Public ReadOnly Property AlarmEnable() As BooleanProperty Implements IBacnetAlarmParametersProvider.AlarmEnable
            Get
                ' Refreshes the flag on each read, so callers see the owner's current answer
                ' rather than a stored value.
                m_Enabled.Value = DirectCast(Me, IBacnetAlarmParametersProvider).AlarmEnableValue
                Return m_Enabled
            End Get
        End Property

        Private ReadOnly Property AlarmEnableValue As Boolean Implements IBacnetAlarmParametersProvider.AlarmEnableValue
            Get
                ' If the owner is not a resolver, alarms count as disabled.
                If TypeOf ResourceOwner Is IBacnetAlarmEnabledResolver
                    Return DirectCast(ResourceOwner, IBacnetAlarmEnabledResolver).ResolveEnabled(Me)
                End If

                Return False
            End Get
        End Property

        ''' <summary>
        ''' Gets the alarm type.
        ''' </summary>
        ''' <value>The alarm type.</value>
        Public ReadOnly Property AlarmType() As BacnetAlarmType Implements IBacnetAlarmParametersProvider.AlarmType
            Get
                ' Maps by numeric value: the object type's value is reinterpreted as a
                ' BacnetAlarmType, so the two enumerations must share numbers.
                Return CType(Me.ObjectType.Value, BacnetAlarmType)
            End Get
        End Property


#End Region

#Region "Constructor"

        ''' <summary>
        ''' Initializes a new instance of the <see cref="BacnetObjectAndAlarmParametersProperty"/> class.
        ''' </summary>
        ''' <param name="owner">The <see cref="BacnetObjectParametersProperty"/> parent.</param>
        ''' <param name="name">The name of this <see cref="BacnetObjectAndAlarmParametersProperty"/>.</param>
        Public Sub New(ByVal owner As Object, ByVal name As String)
            MyBase.New(owner, name)

            m_Enabled = New BooleanProperty(Me, "Enabled")

            ' The owner and name go to the base constructor first; the alarm parameters are then
            ' added as a child keyed "AlarmParameters", which the getter above looks up.
            AddNewElement(New BacnetAlarmParametersProperty(Me, "AlarmParameters"))
        End Sub

#End Region


    End Class
End Namespace
