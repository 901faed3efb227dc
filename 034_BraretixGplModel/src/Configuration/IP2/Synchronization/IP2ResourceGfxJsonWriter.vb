' Defines three JSON writers, one each for schedule, calendar and timer resources. Each narrows
' ObjectToWrite to its resource type, claims any type assignable to that resource, and packages
' exactly one configuration request. The request comes from CreateConfigurationWriteRequest with a
' name and a callback. The callback registers, on the resolver it is given, the writer that will
' serialize the resource's runtime type. Schedule and calendar requests are named "WriteBacnet"
' and route to the Bacnet JSON writers, such as IP2CalendarResourceBacnetJsonWriter. The timer
' request is named "Write" and routes to IP2TimerResourceJsonWriter.
Imports Braretix.Gpl.Model.Configuration.IP.Synchronization
Imports Braretix.Shared.Json
Imports Braretix.Shared.ObjectWrite
Imports Braretix.Shared.Properties

Namespace Configuration.IP2.Synchronization
    Public Class IP2ScheduleResourceGfxJsonWriter
        Inherits IP2GfxConfigurableResourceJsonWriter

#Region "Specifics"
        ''' <summary>
        ''' Narrows the base property; the getter's DirectCast throws InvalidCastException if the
        ''' base holds an object that is not a schedule resource.
        ''' </summary>
        Public Overloads Property ObjectToWrite As IP2BacnetScheduleResource
            Get
                Return DirectCast(MyBase.ObjectToWrite, IP2BacnetScheduleResource)
            End Get
            Set(value As IP2BacnetScheduleResource)
                MyBase.ObjectToWrite = value
            End Set
        End Property

        ''' <summary>
        ''' IsAssignableFrom also accepts subclasses of the schedule resource, not only the exact
        ''' type.
        ''' </summary>
        Public Overrides Function CanWrite(ObjectType As System.Type) As Boolean
            Return GetType(IP2BacnetScheduleResource).IsAssignableFrom(ObjectType)
        End Function

#End Region

#Region "Requests"
        ''' <summary>
        ''' The package always holds this single request.
        ''' </summary>
        Protected Overrides Function GetRequestsToPackage() As List(Of IP2ConfigurationRequest)
            Return New List(Of IP2ConfigurationRequest) From {
                GetBacnetWriteRequest()
            }
        End Function

        Private Function GetBacnetWriteRequest() As IP2ConfigurationRequest
            Dim req As IP2ConfigurationRequest = Me.CreateConfigurationWriteRequest(
                "WriteBacnet",
                Sub(writerResolver As ObjectWriterResolver)
                    ' The callback reads ObjectToWrite when the resolver invokes it, not when the
                    ' request is built. It registers under the instance's runtime type, so a
                    ' subclass instance is keyed by its own type.
                    writerResolver.RegisterObjectWriter(ObjectToWrite.GetType, GetType(IP2ScheduleResourceBacnetJsonWriter))
                End Sub
            )
            Return req
        End Function
#End Region

    End Class

    ''' <summary>
    ''' Same request shape as the schedule writer, but the resolver is pointed at the calendar
    ''' Bacnet writer.
    ''' </summary>
    Public Class IP2CalendarResourceGfxJsonWriter
        Inherits IP2GfxConfigurableResourceJsonWriter

#Region "Specifics"
        Public Overloads Property ObjectToWrite As IP2BacnetCalendarResource
            Get
                Return DirectCast(MyBase.ObjectToWrite, IP2BacnetCalendarResource)
            End Get
            Set(value As IP2BacnetCalendarResource)
                MyBase.ObjectToWrite = value
            End Set
        End Property

        Public Overrides Function CanWrite(ObjectType As System.Type) As Boolean
            Return GetType(IP2BacnetCalendarResource).IsAssignableFrom(ObjectType)
        End Function

#End Region

#Region "Requests"

        Protected Overrides Function GetRequestsToPackage() As List(Of IP2ConfigurationRequest)
            Return New List(Of IP2ConfigurationRequest) From {
                GetBacnetWriteRequest()
            }
        End Function

        Private Function GetBacnetWriteRequest() As IP2ConfigurationRequest
            Dim req As IP2ConfigurationRequest = Me.CreateConfigurationWriteRequest(
                "WriteBacnet",
                Sub(writerResolver As ObjectWriterResolver)
                    ' Registering the calendar Bacnet writer means the merged scheduler device
                    ' configuration ends up in this request's payload.
                    writerResolver.RegisterObjectWriter(ObjectToWrite.GetType, GetType(IP2CalendarResourceBacnetJsonWriter))
                End Sub
            )
            Return req
        End Function
#End Region

    End Class

    ''' <summary>
    ''' Unlike the other two writers, this one names its request "Write" and routes to a
    ''' timer-specific writer rather than a Bacnet one.
    ''' </summary>
    Public Class IP2TimerResourceGfxJsonWriter
        Inherits IP2GfxConfigurableResourceJsonWriter

#Region "Specifics"
        Public Overloads Property ObjectToWrite As IP2TimerResource
            Get
                Return DirectCast(MyBase.ObjectToWrite, IP2TimerResource)
            End Get
            Set(value As IP2TimerResource)
                MyBase.ObjectToWrite = value
            End Set
        End Property

        Public Overrides Function CanWrite(ObjectType As System.Type) As Boolean
            Return GetType(IP2TimerResource).IsAssignableFrom(ObjectType)
        End Function

#End Region

#Region "Requests"

        Protected Overrides Function GetRequestsToPackage() As List(Of IP2ConfigurationRequest)
            Return New List(Of IP2ConfigurationRequest) From {
                GetTimerWriteRequest()
            }
        End Function

        Private Function GetTimerWriteRequest() As IP2ConfigurationRequest
            Dim req As IP2ConfigurationRequest = Me.CreateConfigurationWriteRequest(
                "Write",
                Sub(writerResolver As ObjectWriterResolver)
                    ' The runtime type of the timer resource is mapped to
                    ' IP2TimerResourceJsonWriter for the duration of this request.
                    writerResolver.RegisterObjectWriter(ObjectToWrite.GetType, GetType(IP2TimerResourceJsonWriter))
                End Sub
            )
            Return req
        End Function
#End Region

    End Class
End Namespace
