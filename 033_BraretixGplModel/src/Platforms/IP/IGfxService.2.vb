' Declares device-facing operations layered on IService: configuration queries, resets of
' persistent values, trend log retrieval, debug sessions, device actions such as actuator
' initialization and sensor calibration, and batch reads of resource values. Callers depend on
' this contract rather than on a concrete service.
Imports Braretix.Gpl.Model.Configuration.IP
Imports Braretix.Network.Data.Services

Namespace Platforms.IP

    Public Interface IGfxService
        Inherits IService


        Function GetConfigurableResourceList() As List(Of ResourceInfo)
        Function IsUpdatingConfiguration() As Boolean
        Sub ResetPersistency()
        Sub ResetPersistentValue(ByVal valueIndex As Integer)
        Sub ClearObjectValuesAndOverrides()
        ''' <summary>
        ''' Trend log records are requested for one BACnet object identifier, with the caller
        ''' supplying two dates, a record count limit and the data-only and ordering flags.
        ''' </summary>
        Function GetTrendLogRecords(ByVal identifier As Network.Data.Bacnet.ObjectIdentifier,
                                    ByVal minDate As DateTime,
                                    ByVal maxDate As DateTime,
                                    ByVal maxRecordCount As Integer,
                                    ByVal dataOnly As Boolean,
                                    ByVal descendingOrder As Boolean) As List(Of TrendLogRecord)
        Sub TestEmailAccount(ByVal account As IPEmailAccountResource)
        Sub StartDebug(ByVal updateRate As Single)
        Sub StopDebug()
        Sub InitializeActuator()
        Sub PerformPressureSensorZeroCalibration()
        ''' <summary>
        ''' Accepts any enumerable of value specifications and returns a list, so several resource
        ''' values come back from one call.
        ''' </summary>
        Function ReadMultipleResourceValues(ByVal valuesSpecifications As IEnumerable(Of ResourceValueSpecification)) As List(Of ResourceValue)

    End Interface

End Namespace
