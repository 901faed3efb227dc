' Filters which properties of an IP2BacnetHardwareInputResource are read back from its BACnet
' JSON, on top of the base object-resource reader. The class attribute ties the reader to the
' hardware-input attribute provider in its BACnet context, and that provider supplies the JSON
' names and visibility. This reader then narrows the set using the resource's current object type,
' signal interpretation and alarm value, so the outcome depends on what ObjectToRead already holds
' when each property is checked.
Option Explicit On
Option Infer Off
Option Strict On

Imports Braretix.Network.Data
Imports Braretix.Network.Data.Bacnet
Imports Braretix.Shared.Guards
Imports Braretix.Shared.Json
Imports Braretix.Shared.Properties

Imports Newtonsoft.Json.Linq

Imports Braretix.Gpl.Model.Configuration.IP
Imports Braretix.Gpl.Model.Configuration.IP.Synchronization
Imports Braretix.Gpl.Model.Configuration.Common

Namespace Configuration.IP2.Synchronization
    <ObjectAttributeProviderAttribute(GetType(IP2HardwareInputResourceJsonAttributeProvider), IP2HardwareInputResourceJsonAttributeProvider.BacnetContext)>
    Public Class IP2HardwareInputResourceBacnetJsonReader
        Inherits IP2ObjectResourceBacnetJsonReader

#Region " Public Properties "
        ''' <summary>
        ''' Narrows the base ObjectToRead to the hardware input type; the getter casts, so any other
        ''' object stored through the base property makes it throw InvalidCastException.
        ''' </summary>
        Public Shadows Property ObjectToRead As IP2BacnetHardwareInputResource
            Get
                Return CType(MyBase.ObjectToRead, IP2BacnetHardwareInputResource)
            End Get
            Set(value As IP2BacnetHardwareInputResource)
                MyBase.ObjectToRead = value
            End Set
        End Property
#End Region


#Region " Public Methods "
        Public Overrides Function CanRead(objectType As Type) As Boolean
            Return GetType(IP2BacnetHardwareInputResource).IsAssignableFrom(objectType)
        End Function
#End Region

#Region " Protected Methods "
        ''' <summary>
        ''' A property is read only when the base reader accepts it and the rules below also allow
        ''' it; object name, unit, minimum and maximum are never taken from this JSON.
        ''' </summary>
        Protected Overrides Function ShouldReadProperty(prop As ObjectProperty) As Boolean
            If MyBase.ShouldReadProperty(prop) Then
                Select Case True
                    Case prop Is ObjectToRead.ObjectName : Return False
                    Case prop Is ObjectToRead.ObjectUnit : Return False
                    ' COV increment is read for analog inputs only; for a binary or multi-state
                    ' input this returns False and any JSON value for it is ignored.
                    Case prop Is ObjectToRead.CovIncrement : Return ObjectToRead.ObjectType = ObjectType.AnalogInput
                    Case prop Is ObjectToRead.PersistBinaryStats : Return ObjectToRead.SignalInterpretation.Value = BacnetIPInputSignalInterpretation.Digital
                    ' Alarm settings are read only into a resource that already holds an alarm
                    ' value.
                    Case prop Is ObjectToRead.AlarmProperty : Return ObjectToRead.AlarmProperty.Value IsNot Nothing
                    Case prop Is ObjectToRead.Minimum, prop Is ObjectToRead.Maximum : Return False

                    Case Else : Return True
                End Select
            End If
            Return False
        End Function

        ''' <summary>
        ''' Left empty, so no description is taken from the BACnet JSON for this resource.
        ''' </summary>
        Protected Overrides Sub ReadDescriptionFromJObject(rootNode As JContainer)
            'Nothing to do or to check
        End Sub
#End Region

    End Class
End Namespace
