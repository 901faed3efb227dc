' Abstract base for SmartSense components that exposes its name through ISmartSenseEntity and
' keeps ownable property values pointing back at it. TakeOwnership hands this entity as owner to
' each ISmartSenseEntityOwnable property value and then switches tracking on. ReleaseOwnership
' clears those owners and switches it off. While tracking is on, OnPropertyChanged detaches the
' old ownable value and attaches the new one before the base handler runs. The tracking flag is
' non-serialized, so a deserialized instance has tracking off until TakeOwnership is called again.
Imports Braretix.Shared.Properties
Imports System.Xml
Imports System.Runtime.Serialization

Namespace Configuration.IP.SmartSense
    <Serializable()> _
    <Braretix.Shared.ObjectWrite.Xml.ObjectXmlWriter(GetType(ComponentXmlWriter))> _
    Public MustInherit Class SmartSenseComponentEntity
        Inherits Component
        Implements ISmartSenseEntity, IValidatable

#Region " Properties "

#Region " Name Property Name "

        ''' <summary>
        ''' Explicit ISmartSenseEntity implementation that returns the current value of the Name
        ''' property.
        ''' </summary>
        Private ReadOnly Property ISmartSenseEntity_Name As String Implements ISmartSenseEntity.Name
            Get
                Return Me.Name.Value
            End Get
        End Property

#End Region

#Region " OwnershipManagementEnabled Property Name "

        Protected ReadOnly Property OwnershipManagementEnabled As Boolean
            Get
                Return Me.m_OwnershipManagementEnabled
            End Get
        End Property

#End Region

#End Region

#Region " Fields "

        'Important note: Take care this one is not serialized.
        <NonSerialized()> _
        Private m_OwnershipManagementEnabled As Boolean

#End Region

#Region " Constructors "

#Region " Parameterless Constructor "

        Public Sub New()
            MyBase.New()
        End Sub

#End Region

#Region " Constructor "

        Public Sub New(ByVal name As String)
            MyBase.New(name)
        End Sub

#End Region

        Protected Sub New(ByVal info As SerializationInfo, ByVal context As StreamingContext)
            MyBase.New(info, context)
        End Sub

#End Region

#Region " Methods "

#Region " Public "

        Public MustOverride Function GetCommonResource() As SmartSenseCommonResource Implements ISmartSenseEntity.GetCommonResource

#End Region

#Region " Protected "

#Region " Ownership Management "

#Region " Should Handle Ownership Change "

        ''' <summary>
        ''' Returns True only when tracking is on, the root event really changed a value, and the
        ''' walk from the root event along NextEvent reaches a property owned by this instance
        ''' before any property whose value type is not ownable. For example, a chain whose first
        ''' link holds a non-ownable property returns False even if a later link belongs to this
        ''' entity.
        ''' </summary>
        Protected Overridable Function ShouldHandleOwnershipChange(ByVal e As PropertyValueChangedEventArgs) As Boolean
            If Not Me.OwnershipManagementEnabled Then
                Return False
            End If

            'Avoids useless processing when there was no change.
            If Not e.RootEvent.ValueChanged Then
                Return False
            End If

            Dim currentEvent As PropertyValueChangedEventArgs = e.RootEvent

            While Not currentEvent Is Nothing
                'If one of the values refer to something that's not ownable, then there's nothing to handle from this point of the event chain.
                If Not GetType(ISmartSenseEntityOwnable).IsAssignableFrom(currentEvent.Property.ValueType) Then
                    Return False
                End If

                'Checks if we're at the property that changed on this object (only direct properties are ownable).
                If currentEvent.Property.Owner Is Me Then
                    Return True
                End If

                currentEvent = currentEvent.NextEvent
            End While

            Return False
        End Function

#End Region

        ''' <summary>
        ''' The old value loses its owner before the new value gains it. The base handler runs
        ''' afterwards, whether or not ownership was handled.
        ''' </summary>
        Protected Overrides Sub OnPropertyChanged(ByVal e As PropertyValueChangedEventArgs)
            If Me.ShouldHandleOwnershipChange(e) Then
                'Handles the case when the value is an ownable object.
                Dim oldOwnableValue As Object = e.RootEvent.OldValue
                ' The TypeOf tests make a Nothing or non-ownable old or new value a no-op.
                If TypeOf oldOwnableValue Is ISmartSenseEntityOwnable Then
                    CType(oldOwnableValue, ISmartSenseEntityOwnable).SetOwningEntity(Nothing)
                End If

                Dim newOwnableValue = e.RootEvent.NewValue
                If TypeOf newOwnableValue Is ISmartSenseEntityOwnable Then
                    CType(newOwnableValue, ISmartSenseEntityOwnable).SetOwningEntity(Me)
                End If
            End If

            MyBase.OnPropertyChanged(e)
        End Sub

#Region " Take Ownership "

        ''' <summary>
        ''' Existing values are claimed first and the flag is set afterwards. Only changes made
        ''' after this call are tracked by OnPropertyChanged.
        ''' </summary>
        Protected Overridable Sub TakeOwnership()
            Me.TakePropertiesOwnership()

            Me.m_OwnershipManagementEnabled = True
        End Sub

        Protected Overridable Sub TakePropertiesOwnership()
            For Each prop In Me.Properties
                Me.TakePropertyOwnership(prop)
            Next
        End Sub

        ''' <summary>
        ''' TryCast yields Nothing for a Nothing value or a non-ownable value, so those properties
        ''' are skipped.
        ''' </summary>
        Protected Overridable Sub TakePropertyOwnership(ByVal prop As ObjectProperty)
            Dim ownable = TryCast(prop.Value, ISmartSenseEntityOwnable)
            If Not ownable Is Nothing Then
                ownable.SetOwningEntity(Me)
            End If
        End Sub

#End Region

#Region " Release Ownership "

        ''' <summary>
        ''' Mirrors TakeOwnership. Every ownable property value has its owner cleared, and then
        ''' change tracking is switched off.
        ''' </summary>
        Protected Overridable Sub ReleaseOwnership()
            Me.ReleasePropertiesOwnership()

            Me.m_OwnershipManagementEnabled = False
        End Sub

        Protected Overridable Sub ReleasePropertiesOwnership()
            For Each prop In Me.Properties
                Me.ReleasePropertyOwnership(prop)
            Next
        End Sub

        ''' <summary>
        ''' Any value that is not ownable, including Nothing, is left untouched.
        ''' </summary>
        Protected Overridable Sub ReleasePropertyOwnership(ByVal prop As ObjectProperty)
            'Releases the previous value, as the value is about to change.
            Dim ownable = TryCast(prop.Value, ISmartSenseEntityOwnable)
            If Not ownable Is Nothing Then
                ownable.SetOwningEntity(Nothing)
            End If
        End Sub

#End Region

#End Region

#End Region

#Region " Private "

        ''' <summary>
        ''' Validation is delegated entirely to ValidateProperties from the base component.
        ''' </summary>
        Private Sub IValidatable_Validate() Implements IValidatable.Validate
            Me.ValidateProperties()
        End Sub

#End Region

#End Region

    End Class

End Namespace
