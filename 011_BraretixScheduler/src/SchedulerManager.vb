' Converts calendars and schedules between binary buffers and XML, and works out the port format
' that a schedule given as XML needs. Each conversion makes a model object through ObjectCreator,
' casts it to ISchedulerBinaryObject and either loads XML into it or serializes it. GetFormat
' parses the XML the same way. For enumerated schedules it can also add a custom enumeration to
' the project or rebuild an existing one.
Imports System.Xml
Imports Braretix.Gpl.Model
Imports Braretix.Gpl.Model.Configuration.Common
Imports Braretix.Gpl.Model.CustomEnumerations
Imports Braretix.Gpl.Model.Shapes.Blocks
Imports Braretix.Network.Data
Imports Braretix.Network.Data.Lon
Imports Braretix.Scheduler.Model.Data
Imports Braretix.Scheduler.Model.Data.Lon
Imports Braretix.Scheduler.Model.Enums
Imports Braretix.Scheduler.Tool

Public Class SchedulerManager
    Inherits SchedulerManageBase
    Implements ICalendarTransformService
    Implements IScheduleTransformService

#Region "Contructors..."

    Public Sub New(value As IDevice)
        MyBase.New(value)
    End Sub

#End Region

#Region "ICalendarService"

    Public Function TransformCalendarBinaryToXml(data As Byte()) As String Implements ICalendarTransformService.TransformCalendarBinaryToXml
        Return ToXml(Of Model.Data.Calendar)(data)

    End Function

    Public Function TransformCalendarXmlToBinary(xml As String) As Byte() Implements ICalendarTransformService.TransformCalendarXmlToBinary
        Return ToBinary(Of Model.Data.Calendar)(xml)
    End Function

#End Region

#Region "IScheduleService           "

    Public Function TransformScheduleBinaryToXml(data As Byte()) As String Implements IScheduleTransformService.TransformScheduleBinaryToXml
        Return ToXml(Of Model.Data.Schedule)(data)
    End Function

    Public Function TransformScheduleXmlToBinary(xml As String) As Byte() Implements IScheduleTransformService.TransformScheduleXmlToBinary
        Return ToBinary(Of Model.Data.Schedule)(xml)
    End Function

    ''' <summary>
    ''' Creates an empty instance of T through ObjectCreator, loads the XML into it and returns its
    ''' buffer. T's instance must implement ISchedulerBinaryObject, or the DirectCast throws
    ''' InvalidCastException.
    ''' </summary>
    Private Function ToBinary(Of T)(xml As String) As Byte()
        Dim scheduleBinary = ObjectCreator.GetObjectInstance(Of T)(Model.Enums.ScheduleType.Enumerated, -1)
        DirectCast(scheduleBinary, ISchedulerBinaryObject).LoadXml(xml, False, False)
        Return DirectCast(scheduleBinary, ISchedulerBinaryObject).GetBuffer
    End Function

    ''' <summary>
    ''' ObjectCreator builds the instance from the byte array, and the instance is then serialized
    ''' with ToXml(True).
    ''' </summary>
    Private Function ToXml(Of T)(value As Byte()) As String
        Return DirectCast(ObjectCreator.GetObjectInstance(Of T)(value, 0, -1), ISchedulerBinaryObject).ToXml(True)
    End Function

#End Region

    ''' <summary>
    ''' Parses the XML into a schedule as ToBinary does. A LonSchedule returns the DRF format
    ''' whatever its type code is. Boolean schedules get BooleanFormat, enumerated schedules get an
    ''' enum format, and every other type code returns Nothing.
    ''' </summary>
    Public Function GetFormat(xml As String, project As Project) As PortFormat Implements IScheduleTransformService.GetFormat

        Dim s = ObjectCreator.GetObjectInstance(Of Model.Data.Schedule)(ScheduleType.Enumerated, -1)
        DirectCast(s, ISchedulerBinaryObject).LoadXml(xml, False, False)
        If TypeOf s Is LonSchedule Then
            Return New DrfFormat(New TypeFormatInfo("SNVT_occupancy"))
        End If

        Dim portFormat As PortFormat

        Select Case s.TypeCode
            Case ScheduleType.Boolean
                portFormat = New BooleanFormat

            Case ScheduleType.Enumerated

                ' An "Occupancy" type maps to a fixed enum format and leaves the project's
                ' enumerations untouched.
                If s.Type.Name.Equals("Occupancy") Then
                    portFormat = New EnumFormat("GE", "Bacnet.Standard.Occupancy")
                Else
                    ' Finds the custom enumeration by the type's name and adds it if it is
                    ' missing. If it exists, its members are cleared, so repeated calls rebuild
                    ' the list instead of appending duplicates.
                    Dim enumeration = project.CustomEnumerations.GetEnumerationFromName(s.Type.Name)
                    If enumeration Is Nothing Then
                        enumeration = New Enumeration(s.Type.Name)
                        project.CustomEnumerations.Enumerations.Add(enumeration)

                    Else
                        enumeration.Members.Clear()
                    End If


                    ' System.Enum.GetValues needs s.Type to be an enum type. Each value becomes
                    ' one member, named and numbered from its display-name attribute, so an enum
                    ' with three values gives three members.
                    For Each item In System.Enum.GetValues(s.Type)
                        Dim attr = Tool.Attribute.GetDisplayNameAttribute(DirectCast(item, System.Enum))

                        enumeration.Members.Add(New FixedValueEnumerationMember(attr.DisplayName, attr.NumericValue))
                    Next

                    ' The format refers to the enumeration only by manager key and enumeration
                    ' key, so it stays valid only while the project keeps that enumeration.
                    portFormat = New EnumFormat(project.CustomEnumerations.ManagerKey, enumeration.Key)
                End If

            Case Else
                portFormat = Nothing
        End Select
        Return portFormat
    End Function
End Class
