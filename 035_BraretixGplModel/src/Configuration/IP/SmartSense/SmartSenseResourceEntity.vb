Imports System.Runtime.Serialization
Imports Braretix.Shared.Properties
Imports Braretix.Shared.Collections
Imports Braretix.Gpl.Model.Configuration.IP


Namespace Configuration.IP.SmartSense


    ''' <summary>
    ''' Defines a resource entity.
    ''' </summary>
    <Serializable>
    Public MustInherit Class SmartSenseResourceEntity
        Inherits IPResource
        Implements ISmartSenseEntity


#Region "Fields"

        ''' <summary>
        ''' Indicates whether the ownership management is enabled or not.
        ''' </summary>
        ''' <remarks></remarks>
        <NonSerialized>
        Private m_OwnershipManagementEnabled As Boolean

#End Region


#Region "Properties"

        ''' <summary>
        ''' Gets whether the ownership management is enabled or not (default is false).
        ''' </summary>
        ''' <remarks></remarks>
        Protected ReadOnly Property OwnershipManagementEnabled() As Boolean
            Get
                ' The backing field is NonSerialized, so a deserialized instance reads False here
                ' until TakeOwnership runs again.
                Return m_OwnershipManagementEnabled
            End Get
        End Property

        ''' <summary>
        ''' Gets the name the entity is known by; its owned objects are named after it.
        ''' </summary>
        Protected MustOverride ReadOnly Property EntityName As String

        Private ReadOnly Property ISmartSenseEntity_Name As String Implements ISmartSenseEntity.Name
            Get
                Return Me.EntityName
            End Get
        End Property

        Public MustOverride Function GetCommonResource() As SmartSenseCommonResource Implements ISmartSenseEntity.GetCommonResource

#End Region

#Region "Methods"

        ''' <summary>
        ''' Contructor
        ''' </summary>
        ''' <param name="index"></param>
        ''' <remarks></remarks>
        Protected Sub New(ByVal index As Integer)
            ' Ownership management starts disabled. InternalSetupResource calls TakeOwnership,
            ' which sets owners on the current values first and only then enables the flag.
            MyBase.New(index)
        End Sub

        ''' <summary>
        ''' Contructor 
        ''' </summary>
        ''' <param name="info"></param>
        ''' <param name="context"></param>
        ''' <remarks></remarks>
        Protected Sub New(ByVal info As SerializationInfo, ByVal context As StreamingContext)
            ' The ownership flag is not restored from the stream, so change tracking stays off
            ' until TakeOwnership is called on this instance.
            MyBase.New(info, context)
        End Sub

        ''' <summary>
        ''' Deletes this entity.
        ''' </summary>
        ''' <remarks></remarks>
        Public Overrides Sub Delete()
            ' - Releases ownership
            Me.ReleaseOwnership()

            ' - Deletes this instance
            MyBase.Delete()
        End Sub

        ''' <summary>
        ''' Internal method used to setup the resource.
        ''' </summary>
        ''' <remarks></remarks>
        Protected Overrides Sub InternalSetupResource()
            ' - Setups the resource
            MyBase.InternalSetupResource()

            ' - Assigns properties' ownership
            Me.TakeOwnership()
        End Sub

        ''' <summary>
        ''' Determines whether we need to handle ownership change when our properties change.
        ''' </summary>
        ''' <param name="e"></param>
        ''' <returns></returns>
        ''' <remarks></remarks>
        Protected Overridable Function ShouldHandleOwnershipChange(ByVal e As ResourcePropertyChangedEventArgs) As Boolean
            ' - Leave if ownership management is disabled
            If (Not Me.OwnershipManagementEnabled) Then
                ' While disabled (before setup, or after Delete has called ReleaseOwnership),
                ' assigned values get no owner from the change handler.
                Return False
            End If

            ' - Leave if the change does not modify the value
            If (Not e.RootEvent.ValueChanged) Then
                ' A set that leaves the value unchanged must not release and then retake
                ' ownership.
                Return False
            End If

            ' - Check if the change is an ownable property that is owned by us
            Dim c = e.RootEvent
            ' Walks the event chain from the root. The first link whose property type is not
            ' ownable ends the check with False. The first link whose property is owned by this
            ' entity gives True.
            Do While Not c Is Nothing
                ' - Leave on non-ownable type
                If (Not GetType(ISmartSenseEntityOwnable).IsAssignableFrom(c.Property.ValueType)) Then
                    ' This tests the declared ValueType of the property, not the runtime type of
                    ' the value.
                    Return False
                End If

                ' - Check if the property owner is this instance
                If (c.Property.Owner Is Me) Then
                    ' Comparison is by reference, so only a link whose property Owner is this
                    ' exact instance qualifies.
                    Return True
                End If

                ' - Checks next event
                c = c.NextEvent
            Loop

            ' No link in the chain belongs to this entity, so its values are left alone.
            Return False
        End Function

        ''' <summary>
        ''' Called when any property has been changed.
        ''' </summary>
        ''' <param name="e"></param>
        ''' <remarks></remarks>
        Protected Overrides Sub OnResourcePropertyChanged(ByVal e As ResourcePropertyChangedEventArgs)
            ' - Check if we must handle ownership change
            If (Me.ShouldHandleOwnershipChange(e)) Then
                ' - Releases the old value ownership
                If (Not e.RootEvent.OldValue Is Nothing AndAlso GetType(ISmartSenseEntityOwnable).IsAssignableFrom(e.RootEvent.OldValue.GetType())) Then
                    ' The old value is released before the new one is taken. If both are the same
                    ' instance, it ends up owned by this entity. Here the runtime type of each
                    ' value is checked, and Nothing is skipped.
                    DirectCast(e.RootEvent.OldValue, ISmartSenseEntityOwnable).SetOwningEntity(Nothing)
                End If

                ' - Takes the new value ownership
                If (Not e.RootEvent.NewValue Is Nothing AndAlso GetType(ISmartSenseEntityOwnable).IsAssignableFrom(e.RootEvent.NewValue.GetType())) Then
                    ' Ownership is updated before MyBase.OnResourcePropertyChanged runs, so later
                    ' handlers already see the new value owned.
                    DirectCast(e.RootEvent.NewValue, ISmartSenseEntityOwnable).SetOwningEntity(Me)
                End If
            End If

            ' - Pass event to base class
            MyBase.OnResourcePropertyChanged(e)
        End Sub

        ''' <summary>
        ''' Takes the ownership of our properties.
        ''' </summary>
        ''' <remarks></remarks>
        Protected Overridable Sub TakeOwnership()
            ' - Takes the properties' ownership
            Me.TakePropertiesOwnership()

            ' - Enables ownership management
            m_OwnershipManagementEnabled = True
        End Sub

        ''' <summary>
        ''' Takes the ownership of our properties.
        ''' </summary>
        ''' <remarks></remarks>
        Protected Overridable Sub TakePropertiesOwnership()
            ' - Run through our properties and set our instance as owner
            For Each p In DirectCast(Me.Properties, PowerList(Of ObjectProperty))
                ' - Takes the property ownership
                Me.TakePropertyOwnership(p)
            Next
        End Sub

        ''' <summary>
        ''' Takes ownership of given property value.
        ''' </summary>
        ''' <param name="prop"></param>
        ''' <remarks></remarks>
        Protected Overridable Sub TakePropertyOwnership(ByVal prop As ObjectProperty)
            ' - Takes ownership of our property
            If (TypeOf (prop.Value) Is ISmartSenseEntityOwnable) Then
                ' A value that is Nothing or not ownable is skipped, because TypeOf on Nothing
                ' yields False.
                DirectCast(prop.Value, ISmartSenseEntityOwnable).SetOwningEntity(Me)
            End If
        End Sub

        ''' <summary>
        ''' Releases the ownership of our properties.
        ''' </summary>
        ''' <remarks></remarks>
        Protected Overridable Sub ReleaseOwnership()
            ' - Releases the properties' ownership
            Me.ReleasePropertiesOwnership()

            ' - Disables ownership management
            m_OwnershipManagementEnabled = False
        End Sub

        ''' <summary>
        ''' Releases the ownership of our properties. 
        ''' </summary>
        ''' <remarks></remarks>
        Protected Overridable Sub ReleasePropertiesOwnership()
            ' - Run through our properties and remove the owner
            For Each p In DirectCast(Me.Properties, PowerList(Of ObjectProperty))
                ' - Releases the ownership on our property
                Me.ReleasePropertyOwnership(p)
            Next
        End Sub

        ''' <summary>
        ''' Releases ownership of given property value.
        ''' </summary>
        ''' <param name="prop"></param>
        ''' <remarks></remarks>
        Protected Overridable Sub ReleasePropertyOwnership(ByVal prop As ObjectProperty)
            ' - Releases ownership on our property
            If (TypeOf (prop.Value) Is ISmartSenseEntityOwnable) Then
                ' The owner is cleared without checking that this entity is the current owner.
                DirectCast(prop.Value, ISmartSenseEntityOwnable).SetOwningEntity(Nothing)
            End If
        End Sub

#End Region


#Region "IValidatable Members"

        ''' <summary>
        ''' Validates this instance.
        ''' </summary>
        ''' <remarks></remarks>
        Private Sub IValidatable_Validate() Implements IValidatable.Validate
            ' - Validate the configuration
            Me.ValidateConfiguration(Me.Project.DevicePlatform)
        End Sub

#End Region


    End Class


End Namespace
