' Adapts the common resource writer to IP projects. It declares format version "3.0" and a start
' index of 1, adds BACnet property and write-access elements to each BACnet IP object point, and
' appends a Schedules section listing schedule and calendar resources. It also derives resource
' type ids from BACnet object types. The base class drives the writing and calls these overrides,
' and Writer and Project come from it.
Imports Braretix.Gpl.Model.Configuration
Imports Braretix.Gpl.Model.Configuration.IP
Imports Braretix.Gpl.Model.Configuration.Common

Namespace Platforms.IP
  Public Class IPResourceWriter
    Inherits ResourceWriter

    Protected Overrides ReadOnly Property Version As String
      Get
        Return "3.0"
      End Get
    End Property

    Protected Overrides ReadOnly Property StartIndex As Integer
      Get
        Return 1
      End Get
    End Property

#Region "Constructor"
    Public Sub New(project As Project)
      MyBase.New(project)
    End Sub

    Public Sub New(project As Project, resources As IEnumerable(Of ResourceUsageInfo))
      MyBase.New(project, resources)
    End Sub


#End Region 'Constructor

#Region "Private Methods"

#Region "Points"
    Protected Overrides Sub WritePoint(resource As ResourceUsageInfo)
      MyBase.WritePoint(resource)
    End Sub
    ''' <summary>
    ''' Only BacnetIPObjectResource points get extra elements; other resources get nothing here. A
    ''' point with a priority table is written as BacProp cmd="t" followed by WriteAccess ovr="t". A
    ''' point without one gets BacProp cmd="f", then WriteAccess set="t" unless it is a hardware
    ''' input or PID resource. For example, a hardware input without a table produces only BacProp
    ''' cmd="f".
    ''' </summary>
    Protected Overrides Sub InternalWritePoint(resource As ResourceUsageInfo)
      If TypeOf resource Is BacnetIPObjectResource Then

        Dim bacnetIPObjectResource As BacnetIPObjectResource = DirectCast(resource, BacnetIPObjectResource)

        Me.Writer.WriteStartElement("BacProp")
        If bacnetIPObjectResource.HasPriorityTable() Then
          Me.Writer.WriteAttributeString("cmd", "t")
        Else
          Me.Writer.WriteAttributeString("cmd", "f")
        End If
        Me.Writer.WriteEndElement()

        If bacnetIPObjectResource.HasPriorityTable() Then
          Me.Writer.WriteStartElement("WriteAccess")
          Me.Writer.WriteAttributeString("ovr", "t")
          Me.Writer.WriteEndElement()
        Else
          If Not TypeOf bacnetIPObjectResource Is BacnetIPHardwareInputResource AndAlso Not TypeOf bacnetIPObjectResource Is BacnetIPPidResource Then
            Me.Writer.WriteStartElement("WriteAccess")
            Me.Writer.WriteAttributeString("set", "t")
            Me.Writer.WriteEndElement()
          End If
        End If
      End If
    End Sub
#End Region

#Region "Resources"
    Protected Overrides Sub WriteResourceIndex(resource As ResourceUsageInfo)
      MyBase.WriteResourceIndex(resource)
    End Sub

    Protected Overrides Sub WriteAdditionalInformation()
      ' Write Schedules
      WriteSchedules()
    End Sub

    Protected Sub WriteSchedules()
      ' Schedules come first, then calendars, each in the order the resource manager returns them.
      ' The Schedules element is left out entirely when both groups are empty.
      Dim schedules As List(Of ResourceUsageInfo) = Project.ResourceManager.GetResources(GetType(BacnetIPScheduleResource))
      schedules.AddRange(Project.ResourceManager.GetResources(GetType(BacnetIPCalendarResource)))

      If schedules.Count > 0 Then
        ' Start schedules
        Me.Writer.WriteStartElement("Schedules")
        For Each schedule As ResourceUsageInfo In schedules
          WriteSchedule(schedule)
        Next
        Me.Writer.WriteEndElement() ' Schedules
      End If
    End Sub

    Protected Sub WriteSchedule(resource As ResourceUsageInfo)
      ' The element name comes from the resource type's ResourceConfigurationInfo attribute, which
      ' may be inherited. Index 0 throws if the type has no such attribute. Each entry is an empty
      ' element with index and name attributes.
      Dim ai As ResourceConfigurationInfoAttribute = DirectCast(resource.[GetType]().GetCustomAttributes(GetType(ResourceConfigurationInfoAttribute), True)(0), ResourceConfigurationInfoAttribute)

      Me.Writer.WriteStartElement(ai.ComponentName)
      Me.Writer.WriteAttributeString("index", CStr(resource.Index))
      Me.Writer.WriteAttributeString("name", GetResourceName(resource))

      Me.Writer.WriteEndElement()
    End Sub
#End Region

#End Region
    Protected Overrides Function GetResourceTypeId(resource As ResourceUsageInfo) As Integer
      If TypeOf resource Is BacnetIPObjectResource Then
        ' Adds 100 to the numeric value of the BACnet object type; for example, an object type
        ' whose enumeration value is 2 gives 102. Any resource that is not a BACnet object gets 0.
        Return CInt((DirectCast(resource, BacnetIPObjectResource)).GetObjectIdentifier().ObjectType) + 100
      Else
        Return 0
      End If
    End Function

  End Class
End Namespace
