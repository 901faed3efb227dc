' Models a BACnet/IP timer resource with Direction, TimeBase and Persist settings, plus an
' ObjectName property bound to the resource's Name member. TimeBase selects the engineering-units
' format of the resource. When Persist changes, AssignPersistentResource deletes the first related
' PersistentValueResource and creates a new one under single ownership if Persist is true. A
' non-serialized flag records a Persist change so that HasChanged reports it until Save or Cancel
' clears it. Property-change reactions are skipped while there is no project, while the project is
' changing device platform, and during deserialization.
#Region " Imports "

Imports System.ComponentModel
Imports Braretix.Shared.Properties
Imports Braretix.Gpl.Model.Shapes.Blocks.IP
Imports Braretix.Network.Data.Bacnet
Imports Braretix.Network.Data.Units

#End Region

Namespace Configuration.IP

    <Serializable()>
    <Configuration.Common.PresentValueCompatible(True)>
    <[Description]("Timer")>
    <IncludeInStatistics(True)>
    <DefaultResourceMode(ResourceMode.None Or ResourceMode.GreenLine Or ResourceMode.BACnetIP)>
    <Configuration.Common.ResourceConfigurationInfo("Timer")>
    <ResourceBlockInfo(GetType(BacnetIPTimer))>
    <Braretix.Shared.ObjectRead.Xml.ObjectXmlReader(GetType(IPResourceXmlReader))>
    <Braretix.Shared.ObjectWrite.Xml.ObjectXmlWriter(GetType(IPResourceXmlWriter))>
    Public Class BacnetIPTimerResource
        Inherits IPResource

#Region " Attributes "

        ''' <summary>
        ''' Set only when a Persist notification reports a real value change, and cleared by
        ''' InternalSave and InternalCancel. It is not serialized, so it starts at False after
        ''' deserialization.
        ''' </summary>
        <NonSerialized()>
        Private m_PersistChanged As Boolean = False

#End Region 'Attributes

#Region " Properties "

        <Category("General")>
        <DefaultValue(0)>
        <ValueRepresentation(ValueRepresentation.Enum)>
        <Reportable(True, &H14, "Direction")>
        Public ReadOnly Property Direction As [Shared].Properties.GenericProperty(Of BacnetIPTimerDirection)
            Get
                ' Each getter casts the entry registered under the same name in
                ' InitializeProperties, so names and generic types must match there.
                Return DirectCast(MyBase.Properties("Direction"), [Shared].Properties.GenericProperty(Of BacnetIPTimerDirection))
            End Get
        End Property

        <Category("General")>
        <DisplayName("Time base")>
        <DefaultValue(0)>
        <ValueRepresentation(ValueRepresentation.Enum)>
        <Reportable(True, &HA, "Time Base")>
        Public ReadOnly Property TimeBase As [Shared].Properties.GenericProperty(Of BacnetIPTimerBaseTime)
            Get
                Return DirectCast(MyBase.Properties("TimeBase"), [Shared].Properties.GenericProperty(Of BacnetIPTimerBaseTime))
            End Get
        End Property

        <Category("General")>
        <DefaultValue(False)>
        <Reportable(True)>
        Public ReadOnly Property Persist As [Shared].Properties.GenericProperty(Of Boolean)
            Get
                Return DirectCast(MyBase.Properties("Persist"), [Shared].Properties.GenericProperty(Of Boolean))
            End Get
        End Property

        ''' <summary>
        ''' Gets persistent value index.
        ''' </summary>
        Public ReadOnly Property PersistentValueIndex As Integer
            Get
                ' Returns -1 when the timer has no related PersistentValueResource.
                ' InternalSetupResource tests for that value.
                Dim persistentRes = Me.GetPersistentResource()
                If persistentRes IsNot Nothing Then
                    Return persistentRes.Index
                End If
                Return -1
            End Get
        End Property

        <DisplayName("Object name")>
        <Category("General")>
        <XmlVisible(False)>
        <SerializableProperty(False)>
        Public Overridable ReadOnly Property ObjectName As [Shared].Properties.ReflectionMemberProperty(Of String)
            Get
                ' The property reflects the resource's Name member and is excluded from
                ' serialization itself.
                Return DirectCast(MyBase.Properties("ObjectName"), [Shared].Properties.ReflectionMemberProperty(Of String))
            End Get
        End Property

        Public Overrides ReadOnly Property SummarizedObjectIdentification() As String
            Get
                ' Index 4 gives "TIM5".
                Return "TIM" & (Me.Index + 1)
            End Get
        End Property

#End Region 'Properties

#Region " Constructors "

        Public Sub New(index As Integer)
            MyBase.New(index)
        End Sub

        Protected Sub New(info As System.Runtime.Serialization.SerializationInfo, context As System.Runtime.Serialization.StreamingContext)
            MyBase.New(info, context)
        End Sub

#End Region 'Constructors

#Region " Methods "

        Protected Overrides Sub InitializeProperties()
            MyBase.InitializeProperties()

            ' ObjectName is inserted at ObjectDescription's position so it is listed just before
            ' it. This relies on the base InitializeProperties, called first, having registered
            ' ObjectDescription.
            Me.Properties.Insert(Me.Properties.IndexOf(Me.ObjectDescription), New [Shared].Properties.ReflectionMemberProperty(Of String)(Me, "ObjectName", "Name"))
            Me.Properties.Add(New [Shared].Properties.GenericProperty(Of BacnetIPTimerDirection)(Me, "Direction"))
            Me.Properties.Add(New [Shared].Properties.GenericProperty(Of BacnetIPTimerBaseTime)(Me, "TimeBase"))
            Me.Properties.Add(New [Shared].Properties.GenericProperty(Of Boolean)(Me, "Persist"))

            Me.ObjectName.PropertyResetValue = String.Empty


            ' Commits the initial property values as the saved state of a new timer.
            Me.Save()
        End Sub

        Protected Overrides Sub InternalSetupResource()
            MyBase.InternalSetupResource()

            ' During setup, a missing persistent resource is recreated when Persist is on. The
            ' format is then refreshed; for example, TimeBase Minutes selects minutes.
            If Me.Persist.Value AndAlso Me.PersistentValueIndex = -1 Then
                Me.AssignPersistentResource()
            End If
            Me.UpdateResourceFormat()
        End Sub

        Protected Overrides Sub InternalSave()
            MyBase.InternalSave()
            Me.m_PersistChanged = False
        End Sub

        Protected Overrides Sub InternalCancel()
            MyBase.InternalCancel()
            Me.m_PersistChanged = False
        End Sub

        Public Overrides Function HasChanged() As Boolean
            ' A Persist change counts as a modification even if the base reports none.
            Return MyBase.HasChanged() OrElse Me.m_PersistChanged
        End Function

        Protected Overrides Sub OnResourcePropertyChanged(e As ResourcePropertyChangedEventArgs)
            MyBase.OnResourcePropertyChanged(e)
            If Me.Project IsNot Nothing AndAlso Not Me.Project.ChangingDevicePlatform AndAlso Not Me.Deserializing Then
                ' With Select Case True the first matching case runs, and changes to other
                ' properties are ignored here.
                Select Case True
                    Case e.Property Is Me.TimeBase
                        Me.UpdateResourceFormat()
                    Case e.Property Is Me.Persist
                        ' The persistent resource is rebuilt on every Persist notification, but
                        ' only a real value change sets the flag.
                        Me.AssignPersistentResource()
                        If e.ValueChanged Then
                            Me.m_PersistChanged = True
                        End If
                End Select
            End If

        End Sub

        Protected Overridable Sub ResetPersistValue()
            Me.Persist.Value = False
        End Sub

        Protected Sub AssignPersistentResource()
            ' Without a ResourceManager, neither deletion nor creation happens.
            If Me.ResourceManager IsNot Nothing Then
                Dim persistentRes = Me.GetPersistentResource()
                If persistentRes IsNot Nothing Then
                    ' Any existing persistent resource is deleted first, so Persist staying True
                    ' still produces a fresh resource.
                    persistentRes.Delete()
                End If

                Try
                    If Me.Persist.Value Then
                        persistentRes = Me.CreatePersistentResource()
                    End If
                Catch ex As Exception
                    ' If creation fails, Persist is turned off through the overridable reset and
                    ' the exception is rethrown. Finally then saves Persist, so either the
                    ' requested value or the reset False becomes the committed value.
                    Me.ResetPersistValue()
                    Throw
                Finally
                    Me.Persist.Save()
                End Try
            End If
        End Sub

        Protected Overridable Function CreatePersistentResource() As PersistentValueResource
            ' The timer becomes the source of a single-ownership relation, which is how
            ' GetPersistentResource finds the resource again.
            Dim persistentRes = Me.ResourceManager.CreateNextResource(GetType(PersistentValueResource), Nothing)
            Me.ResourceManager.AddRelation(Me, persistentRes, ResourceRelationshipType.SingleOwnership)
            Return DirectCast(persistentRes, PersistentValueResource)
        End Function

        Private Function GetPersistentResource() As PersistentValueResource
            Dim rels = MyBase.GetRelationsAsSource(GetType(PersistentValueResource))
            ' Only the first relation is used, and an empty list yields Nothing.
            If rels.Count > 0 Then
                Return DirectCast(rels(0).ToResource, PersistentValueResource)
            Else
                Return Nothing
            End If
        End Function

        Private Sub UpdateResourceFormat()
            ' Each of the four time bases maps to the matching engineering unit; for example,
            ' Hours gives an hours format. Any other value throws with the property's display name
            ' and value.
            Select Case Me.TimeBase.Value
                Case BacnetIPTimerBaseTime.Seconds
                    Me.ResourceFormat = New Shapes.Blocks.EngineeringUnitsFormat(EngineeringUnits.seconds)
                Case BacnetIPTimerBaseTime.Minutes
                    Me.ResourceFormat = New Shapes.Blocks.EngineeringUnitsFormat(EngineeringUnits.minutes)
                Case BacnetIPTimerBaseTime.Hours
                    Me.ResourceFormat = New Shapes.Blocks.EngineeringUnitsFormat(EngineeringUnits.hours)
                Case BacnetIPTimerBaseTime.Days
                    Me.ResourceFormat = New Shapes.Blocks.EngineeringUnitsFormat(EngineeringUnits.days)
                Case Else
                    Throw New Exception(String.Format("Unexpected {0} ({1})", Me.TimeBase.DisplayName, Me.TimeBase.Value))
            End Select
        End Sub

#End Region 'Methods

    End Class


End Namespace
