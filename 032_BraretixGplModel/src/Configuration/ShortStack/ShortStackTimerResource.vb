' Configures a ShortStack timer with a direction, a time base and an optional persistence flag.
' Turning Persist on creates a PersistentValueResource and links it to the timer with a
' single-ownership relation. Every change of Persist first deletes any linked persistent resource.
' Validation checks that the linked resource's index fits the platform maximum, and removing the
' last user clears Persist.
Imports System.Runtime.Serialization

Namespace Configuration.ShortStack
    <Serializable, System.ComponentModel.Description("Timer"), IncludeInStatistics(True), _
    DefaultResourceMode(ResourceMode.MultipleIndexes Or ResourceMode.SharingAllowed Or ResourceMode.InactiveAllowed Or ResourceMode.Dynamic Or ResourceMode.MultipleResources)> _
    <Common.ResourceConfigurationInfo("Timer")>
    Public Class ShortStackTimerResource
        Inherits ShortStackResource
        Public ReadOnly Property Direction As EnumerationProperty(Of TimerDirection)
            Get
                Return Properties.Item("Direction")
            End Get
        End Property

        Public ReadOnly Property TimeBase As EnumerationProperty(Of TimerBaseTime)
            Get
                Return Properties.Item("TimeBase")
            End Get
        End Property


        ''' <summary>
        ''' Returns -1 when no persistent resource is linked, otherwise the zero-based index of the
        ''' linked resource.
        ''' </summary>
        Public ReadOnly Property PersistentValueIndex As Integer
            Get
                Dim resource = Me.GetPersistentResource
                If resource IsNot Nothing Then
                    Return resource.Index
                Else
                    Return -1
                End If
            End Get
        End Property


        Public ReadOnly Property Persist As BooleanProperty
            Get
                Return Properties.Item("Persist")
            End Get
        End Property

        Sub New(index As Integer)
            MyBase.New(index)
        End Sub

        Protected Sub New(ByVal info As SerializationInfo, ByVal context As StreamingContext)
            MyBase.New(info, context)

        End Sub

        Protected Overrides Sub InitializeProperties()
            MyBase.InitializeProperties()

            Me.Properties.Add(New EnumerationProperty(Of TimerDirection)(Me, "Direction", 1))
            Me.Properties.Add(New EnumerationProperty(Of TimerBaseTime)(Me, "TimeBase", 1))
            Me.Properties.Add(New BooleanProperty(Me, "Persist"))


            ' Unlike the defaults guarded by IsNew in other resources, these are applied on every
            ' InitializeProperties call and then committed by Save.
            Me.Direction.Value = ShortStack.TimerDirection.CountUp
            Me.TimeBase.Value = ShortStack.TimerBaseTime.Seconds
            TimeBase.ResourceDrivenUserTrigger = True
            ' Persist only controls the linked resource and is not written into the binary stream.
            Me.Persist.IncludeInBinaryStream = False

            Save()
        End Sub

        Protected Overrides Sub OnResourcePropertyChanged(ByVal e As Configuration.ResourcePropertyChangedEventArgs)
            MyBase.OnResourcePropertyChanged(e)
            ' Skipped during deserialization so that restoring Persist neither creates nor deletes
            ' persistent resources.
            If Deserializing Then Return

            If e.Property Is Persist Then

                'remove the existing link to a persistent block if exists
                Dim resource = Me.GetPersistentResource()
                ' Any existing link is deleted first, so setting Persist to True again replaces
                ' the resource instead of adding a second one.
                If resource IsNot Nothing Then
                    resource.Delete()
                End If

                If CBool(e.NewValue) Then
                    ' If creating the resource or adding the relation fails, Persist is reverted
                    ' to False and the original exception is rethrown.
                    Try
                        resource = DirectCast(ResourceManager.CreateNextResource(GetType(PersistentValueResource), Nothing), PersistentValueResource)
                        ResourceManager.AddRelation(Me, resource, ResourceRelationshipType.SingleOwnership)
                    Catch ex As Exception
                        Persist.Value = False
                        Throw
                    End Try
                End If

                Persist.Save()

            End If
        End Sub

        Public Overrides Sub ValidateConfiguration(ByVal platform As Platforms.Platform)
            MyBase.ValidateConfiguration(platform)
            If Persist.Value Then
                Dim resource = Me.GetPersistentResource()
                Dim max = platform.GetMaximumNumberOfResource(GetType(PersistentValueResource))
                ' Indexes are zero-based, so a maximum of 4 accepts indexes 0 to 3 and rejects 4.
                ' A missing linked resource also fails validation.
                If resource Is Nothing OrElse resource.Index >= max Then
                    Dim displayName = ResourceManager.GetResourceDisplayName(GetType(PersistentValueResource))
                    Throw New InvalidConfigurationException(String.Format("The current device supports a maximum of {0} instances for the type '{1}'.", max, displayName))
                End If
            End If
        End Sub

        Private Function GetPersistentResource() As PersistentValueResource
            Dim relations = Me.GetRelationsAsSource(GetType(PersistentValueResource))
            ' Only the first relation is used, since the link is created with single ownership.
            If relations.Count > 0 Then
                Return relations.Item(0).ToResource
            End If
            Return Nothing
        End Function

        Protected Overrides Sub ManageLastUserRemoved(user As ResourceUserInfo)
            MyBase.ManageLastUserRemoved(user)
            ' With no user left the timer drops persistence. Outside deserialization the Persist
            ' change handling then deletes the linked PersistentValueResource.
            Persist.Value = False
        End Sub
    End Class
End Namespace
