' Serializes timer resources to and from JSON. The attribute provider renames the timer
' properties. The reader and writer convert Direction between the enum and the strings "Up" and
' "Down". The reader also derives the value format from TimeBase, using the next larger unit. All
' three classes share the provider's names, so the reader looks for the same keys the writer
' emits.
Option Strict On
Option Infer Off

Imports Braretix.Gpl.Model.Configuration.IP
Imports Braretix.Gpl.Model.Configuration.IP.Resources
Imports Braretix.Gpl.Model.Configuration.IP2.Resources
Imports Braretix.Gpl.Model.Shapes.Blocks
Imports Braretix.Network.Data.Units
Imports Braretix.Shared.Json
Imports Braretix.Shared.Properties
Imports Newtonsoft.Json.Linq

Namespace Configuration.IP2.Synchronization

#Region "IP2TimerResourceJson"

Public Class IP2TimerResourceJsonAttributeProvider
    Inherits IPResourceJsonAttributeProvider

#Region "Methods"

    Public Overrides Function CanProvide(objectType As Type) As Boolean
        Return GetType(IP2TimerResource).IsAssignableFrom(objectType)
    End Function

    Public Overrides Sub GetPropertiesAttributes(container As Braretix.Shared.Properties.IObjectPropertyContainer, propertyAttributes As Braretix.Shared.Properties.DynamicAttributesDictionary(Of Braretix.Shared.Properties.ObjectProperty))
        MyBase.GetPropertiesAttributes(container, propertyAttributes)

        Dim timerResource As IP2TimerResource
        timerResource = TryCast(container, IP2TimerResource)

        If timerResource IsNot Nothing Then
            ' ObjectName is serialized under "key", and TimeBase under "units".
            propertyAttributes.AddAttribute(timerResource.ObjectName, New JsonPropertyNameAttribute("key"))
            propertyAttributes.AddAttribute(timerResource.Direction, New JsonPropertyNameAttribute("direction"))
            propertyAttributes.AddAttribute(timerResource.TimeBase, New JsonPropertyNameAttribute("units"))
            propertyAttributes.AddAttribute(timerResource.Persist, New JsonPropertyNameAttribute("persist"))
        End If
    End Sub

#End Region  'Methods

End Class  'IP2TimerResourceJsonAttributeProvider

<ObjectAttributeProviderAttribute(GetType(IP2TimerResourceJsonAttributeProvider))>
Public Class IP2TimerResourceJsonReader
    Inherits IPResourceJsonReader

#Region "Properties"

    Public Overloads Property ObjectToRead() As IP2TimerResource
        Get
            Return DirectCast(MyBase.ObjectToRead, IP2TimerResource)
        End Get
        Set(value As IP2TimerResource)
            MyBase.ObjectToRead = value
        End Set
    End Property

#End Region  'Properties

#Region "Methods"

    Public Overrides Function CanRead(objectType As Type) As Boolean
        Return GetType(IP2TimerResource).IsAssignableFrom(objectType)
    End Function

    ''' <summary>
    ''' Only the Direction property object, matched by reference, gets custom parsing; every other
    ''' property uses the base reader.
    ''' </summary>
    Protected Overrides Sub ReadPropertyFromJObject(prop As ObjectProperty, node As JContainer)
        Select Case True
            Case prop Is Me.ObjectToRead.Direction
                Me.ReadDirectionFromJObject(node)
            Case Else
                MyBase.ReadPropertyFromJObject(prop, node)
        End Select
    End Sub

    Private Sub ReadDirectionFromJObject(node As JContainer)
        Dim propertyName As String = MyBase.AttributeResolver.GetJsonPropertyName(Me.ObjectToRead.Direction)
        Dim value As String = Nothing

        ' If the property is absent, Direction keeps its current value.
        If JsonTools.ReadIfAvailable(Of String)(node, propertyName, value) Then
            Dim direction As BacnetIPTimerDirection
            ' Matching is case-sensitive, so "up" or "UP" raises JSonReadException, as does any
            ' other text.
            Select Case value
                Case "Up" : direction = BacnetIPTimerDirection.CountUp
                Case "Down" : direction = BacnetIPTimerDirection.CountDown
                Case Else : Throw New JSonReadException(node, propertyName, $"{value} is not a valid {GetType(BacnetIPTimerDirection).Name} enum member")
            End Select
            Me.ObjectToRead.Direction.FastSetValue(direction)
        End If
    End Sub  'ReadDirectionFromJObject

    ''' <summary>
    ''' The format unit is one step larger than the time base. For example, a Seconds time base
    ''' yields a Minutes format, and Milliseconds yields Seconds.
    ''' </summary>
    Protected Overrides Sub ReadFormatFromJContainer(rootNode As JContainer)
        Select Case ObjectToRead.TimeBase.Value
            Case BacnetIPTimerBaseTime.Milliseconds
                MyBase.ReadFormatFromObjectUnit(EngineeringUnits.Seconds)
            Case BacnetIPTimerBaseTime.Seconds
                MyBase.ReadFormatFromObjectUnit(EngineeringUnits.Minutes)
            Case BacnetIPTimerBaseTime.Minutes
                MyBase.ReadFormatFromObjectUnit(EngineeringUnits.Hours)
            Case BacnetIPTimerBaseTime.Hours
                MyBase.ReadFormatFromObjectUnit(EngineeringUnits.Days)
            Case Else
                ' Any other TimeBase value stops the read with an exception naming the property
                ' and its value.
                Throw New Exception(String.Format("Unexpected {0} ({1})", ObjectToRead.TimeBase.DisplayName, ObjectToRead.TimeBase.Value))
        End Select
    End Sub

    ''' <summary>
    ''' A format is derived only when the resource has none yet or already uses engineering units.
    ''' Any other existing format is left alone.
    ''' </summary>
    Protected Overrides Function ShouldReadFormat() As Boolean
        Return ObjectToRead.ResourceFormat Is Nothing OrElse TypeOf ObjectToRead.ResourceFormat Is EngineeringUnitsFormat
    End Function

#End Region  'Methods

End Class  'IP2TimerResourceJsonReader

<ObjectAttributeProviderAttribute(GetType(IP2TimerResourceJsonAttributeProvider))>
Public Class IP2TimerResourceJsonWriter
    Inherits IPResourceJsonWriter

#Region "Properties"

    Public Overloads Property ObjectToWrite() As IP2TimerResource
        Get
            Return DirectCast(MyBase.ObjectToWrite, IP2TimerResource)
        End Get
        Set(value As IP2TimerResource)
            MyBase.ObjectToWrite = value
        End Set
    End Property

#End Region  'Properties

#Region "Methods"

    Public Overrides Function CanWrite(objectType As Type) As Boolean
        Return GetType(IP2TimerResource).IsAssignableFrom(objectType)
    End Function

    Protected Overrides Sub WritePropertyToJObject(prop As ObjectProperty, node As JContainer)
        Select Case True
            Case prop Is Me.ObjectToWrite.Direction
                Me.WriteDirectionToJObject(node)
            Case Else
                MyBase.WritePropertyToJObject(prop, node)
        End Select
    End Sub

    Private Sub WriteDirectionToJObject(node As JContainer)
        ' Any Direction other than CountUp is written as "Down", so only the two values the reader
        ' accepts are ever produced.
        Dim value As String = If(Me.ObjectToWrite.Direction.Value = BacnetIPTimerDirection.CountUp, "Up", "Down")
        Dim propertyName As String = MyBase.AttributeResolver.GetJsonPropertyName(Me.ObjectToWrite.Direction)

        JsonTools.WriteElementValueFromPath(node, propertyName, value)
    End Sub

#End Region  'Methods

End Class  'IP2TimerResourceJsonWriter
#End Region  'IP2TimerResourceJson
End Namespace
