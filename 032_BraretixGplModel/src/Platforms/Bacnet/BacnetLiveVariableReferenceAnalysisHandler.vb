' Finds and rewrites links from configuration items to BACnet resources that the items name by
' instance number, where the instance is the resource's Index plus one. Each handler scans the
' project for matching items and adds an ExplicitReferenceInfo to the result for each match. Each
' info's Update writes Index plus one back into the referring item and saves it. Once a match is
' found, later candidates are skipped unless the query scope is AllRefs.
Imports Braretix.Gpl.Model.Configuration
Imports Braretix.Gpl.Model.Configuration.Common.Devices
Imports Braretix.Gpl.Model.Configuration.Common.Variables
Imports Braretix.Gpl.Model.Configuration.Bacnet
Imports Braretix.Network.Data.Bacnet
Imports Braretix.Network.Data

Namespace Platforms.Bacnet
    ''' <summary>
    ''' Links a live variable that targets a local object to that object's resource.
    ''' </summary>
    Public Class BacnetLiveVariableReferenceInfo
        Inherits ExplicitReferenceInfo

#Region " Properties "
        Public ReadOnly Property Variable As LiveBacnetVariable
            Get
                Return DirectCast(From.Owner, LiveBacnetVariable)
            End Get
        End Property

        Public ReadOnly Property ObjectResource As BacnetObjectResource
            Get
                Return DirectCast([To], BacnetObjectResource)
            End Get
        End Property
#End Region

#Region " Construction "
        Public Sub New(ByVal referenceable As IReferenceable, ByVal owner As BacnetObjectResource, ByVal variable As LiveBacnetVariable)
            ' The base constructor takes the referring item second and the referenced resource
            ' third. The Variable and ObjectResource casts depend on this order.
            MyBase.New(referenceable, variable, owner)
        End Sub
#End Region

#Region " Methods "
        Protected Overrides Sub Update()
            ' The instance is written as Index plus one, so a resource at Index 4 is written as
            ' instance 5.
            Variable.Target.Value.ObjectInstance.FastSetValue(ObjectResource.Index + 1)
            Variable.Target.Value.ObjectInstance.Save()
        End Sub
#End Region
    End Class

    ''' <summary>
    ''' Links an object resource to an external point resource that names it by object identifier.
    ''' </summary>
    Public Class BacnetNetworkValueReferenceInfo
        Inherits ExplicitReferenceInfo

#Region " Properties "
        Public ReadOnly Property NetworkValueResource As BacnetExternalPointResource
            Get
                Return DirectCast([To], BacnetExternalPointResource)
            End Get
        End Property

        Public ReadOnly Property ObjectResource As BacnetObjectResource
            Get
                Return DirectCast(From.Owner, BacnetObjectResource)
            End Get
        End Property

#End Region

#Region " Construction "
        Public Sub New(ByVal referenceable As IReferenceable, ByVal objectResource As BacnetObjectResource, ByVal owner As BacnetExternalPointResource)
            MyBase.New(referenceable, objectResource, owner)
        End Sub
#End Region

#Region " Methods "
        Protected Overrides Sub Update()
            ' The point's ObjectID is rewritten only when the referenced item is the object
            ' resource itself.
            If Referenceable Is ObjectResource Then
                ' The resource's object type is kept and the instance is replaced with Index plus
                ' one. The result is packed into the 32-bit form that ObjectID stores.
                NetworkValueResource.ObjectID.FastSetValue(New ObjectIdentifier(ObjectResource.GetObjectIdentifier.ObjectType, ObjectResource.Index + 1).ToUInt32)
                NetworkValueResource.ObjectID.Save()
            End If
        End Sub
#End Region

    End Class

    ''' <summary>
    ''' Finds alarm parameter providers whose notification class instance names a notification class
    ''' resource.
    ''' </summary>
    Public Class BacnetNotificationClassReferenceAnalysisHandler
        Inherits ObjectReferenceAnalysisHandler

        Public Overrides Function AnalyzeReferences(ByVal analyzer As ReferenceAnalyzer, ByVal referenceable As IReferenceable, ByVal result As ReferenceAnalysisResult) As Boolean
            Dim bFound As Boolean = False

            ' Any referenceable that is not a notification class resource yields no references,
            ' and the function returns False.
            If TypeOf referenceable Is BacnetNotificationClassResource Then
                ' Iterate through each BacnetAlarmParametersProvider
                For Each r As ResourceUsageInfo In analyzer.Project.ResourceManager.GetResources(GetType(IBacnetAlarmParametersProvider), True)
                    Dim apr As IBacnetAlarmParametersProvider = DirectCast(r, IBacnetAlarmParametersProvider)
                    ' After the first match, the remaining providers are passed over unless the
                    ' scope is AllRefs, though the loop still runs to the end.
                    If bFound AndAlso result.Query.Options.Scope <> ReferenceAnalysisScope.AllRefs Then Continue For

                    ' Only providers with alarms enabled count. A provider matches when its
                    ' instance equals Index plus one, so Index 0 matches instance 1.
                    If apr IsNot Nothing AndAlso apr.AlarmEnableValue AndAlso _
                         apr.AlarmParameters.NotificationClassInstance.Value = (DirectCast(referenceable, BacnetNotificationClassResource)).Index + 1 Then
                        result.References(referenceable).Add(New BacnetAlarmReferenceInfo(referenceable, DirectCast(referenceable, BacnetNotificationClassResource), apr))
                        bFound = True
                    End If
                Next r
            End If

            Return bFound
        End Function

    End Class
    ''' <summary>
    ''' Links an alarm parameter provider to the notification class resource it names.
    ''' </summary>
    Public Class BacnetAlarmReferenceInfo
        Inherits ExplicitReferenceInfo

#Region " Properties "
        Public ReadOnly Property Alarm As IBacnetAlarmParametersProvider
            Get
                Return DirectCast(From.Owner, IBacnetAlarmParametersProvider)
            End Get
        End Property

        Public ReadOnly Property ObjectResource As BacnetNotificationClassResource
            Get
                Return DirectCast([To], BacnetNotificationClassResource)
            End Get
        End Property
#End Region

#Region " Construction "
        Public Sub New(ByVal referenceable As IReferenceable, ByVal owner As BacnetNotificationClassResource, ByVal info As IBacnetAlarmParametersProvider)
            MyBase.New(referenceable, info, owner)
        End Sub
#End Region

#Region " Methods "
        Protected Overrides Sub Update()
            ' Writes Index plus one back into the provider's notification class instance,
            ' mirroring the comparison in the handler.
            Alarm.AlarmParameters.NotificationClassInstance.FastSetValue(ObjectResource.Index + 1)
            Alarm.AlarmParameters.NotificationClassInstance.Save()
        End Sub
#End Region
    End Class

    ''' <summary>
    ''' Finds live variables that target BACnet objects owned by the referenceable.
    ''' </summary>
    Public Class BacnetLiveVariableReferenceAnalysisHandler
        Inherits ObjectReferenceAnalysisHandler

#Region " Overrides Function AnalyzeReferences(analyzer, referenceable, result) "

        Public Overrides Function AnalyzeReferences(ByVal analyzer As ReferenceAnalyzer, ByVal referenceable As IReferenceable, ByVal result As ReferenceAnalysisResult) As Boolean
            Dim bFound As Boolean = False
            ' Search among all bacnet objects within the device, keep the ones which are children of referenceable
            Dim objectResources As List(Of BacnetObjectResource) = GetOwnershipRelationChildrenResources(Of BacnetObjectResource)(referenceable)

            ' Only resources owned by the referenceable are candidates. With none, the variables
            ' are never read and the function returns False.
            If objectResources.Count > 0 Then
                Dim variables As List(Of LiveBacnetVariable) = analyzer.Project.VariableManager.GetVariables(Of LiveBacnetVariable)()

                For Each variable As LiveBacnetVariable In variables

                    If bFound AndAlso result.Query.Options.Scope <> ReferenceAnalysisScope.AllRefs Then Continue For
                    ' Only variables whose target uses the local device are compared.
                    If Not variable.Target.Value.UseLocalDevice.Value Then Continue For

                    ' Builds the identifier the variable points at from its stored type and
                    ' instance, so it can be compared with each resource's identifier.
                    Dim temp As New ObjectIdentifier(variable.Target.Value.ObjectType.Value, variable.Target.Value.ObjectInstance.Value)

                    For Each objectResource As BacnetObjectResource In objectResources
                        If bFound AndAlso result.Query.Options.Scope <> ReferenceAnalysisScope.AllRefs Then Continue For


                        ' With AllRefs scope, one variable can match several resources, and each
                        ' match adds its own reference info.
                        If objectResource.GetObjectIdentifier() = temp Then
                            result.References(referenceable).Add(New BacnetLiveVariableReferenceInfo(referenceable, objectResource, variable))
                            bFound = True
                        End If

                    Next objectResource
                Next variable
            End If

            Return bFound
        End Function

#End Region
    End Class


End Namespace
