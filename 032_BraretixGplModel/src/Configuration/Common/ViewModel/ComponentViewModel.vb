' Abstract base for view models that mirror the properties of a model object. The constructor
' stores the model and extra objects, gets the ViewModelManager from the subclass, then runs
' InitializeViewProperties, which subscribes to the project's measurement-system changes.
' Subclasses add each property through AddViewModelPropertyWithReference, which applies
' attributes, aligns units with the model property and records a binding between the two. It also
' hooks change events on a property named Name or ObjectName. Reinitializing tears down the
' bindings and every property except Name, rebuilds them and raises ViewModelProppertiesChanged.
' Dispose unhooks the handlers, disposes nested view models and releases the bindings.
Imports System.ComponentModel
Imports System.Drawing
Imports Braretix.Gpl.Model.Shapes.Blocks
Imports Braretix.Network.Data
Imports Braretix.Network.Data.Units
Imports Braretix.Shared.Collections
Imports Braretix.Shared.Properties
Imports Braretix.Shared.Runtime
Imports Braretix.Shared.Tools
Imports System.Reflection

Namespace Configuration.Common.ViewModel
    Public MustInherit Class ComponentViewModel
        Inherits Braretix.Shared.Properties.Component
        Implements IDisposable

#Region "Fields"
        ''' <summary>
        ''' Each entry links one view-model property to its model property; the list is disposed and
        ''' cleared on reinitialization and on Dispose.
        ''' </summary>
        Private m_BindingList As New List(Of PropertyBindingClass)
        ''' <summary>
        ''' Kept so Dispose can detach the name-change handlers added in
        ''' AddViewModelPropertyWithReference.
        ''' </summary>
        Private m_ObjectNameProperty As ObjectProperty
        Private m_NameProperty As ObjectProperty
        Private m_Disposed As Boolean

        Private m_ExtraObject() As Object
        Private m_ModelObject As Object
        Private m_ViewModelManager As ViewModelManager
        ''' <summary>
        ''' Set while OnOwnerNameChanged writes Name, so the change that write raises is not
        ''' mirrored back again.
        ''' </summary>
        Private m_Manual As Boolean = False

#End Region

#Region "Constructors"

        Public Sub New(modelObject As Object, name As String, ByVal ParamArray extraObject() As Object)
            MyBase.New(name)
            m_ModelObject = modelObject
            m_ExtraObject = extraObject
            ' Both calls are overridable and run before the derived constructor body, so overrides
            ' must not depend on state that body sets. The manager must be set first because
            ' InitializeViewProperties reaches the project through it.
            m_ViewModelManager = GetViewModelManager()
            InitializeViewProperties()
        End Sub


#End Region

#Region "Public Properties"


        Protected ReadOnly Property ViewModelManager As ViewModelManager
            Get
                Return m_ViewModelManager
            End Get
        End Property

        <Operational(False, PropertyOperationState.View)>
        Public Overrides ReadOnly Property Name As GenericProperty(Of String)
            Get
                Return MyBase.Name
            End Get
        End Property

        Protected ReadOnly Property BindingList As List(Of PropertyBindingClass)
            Get
                Return m_BindingList
            End Get
        End Property

        Public ReadOnly Property Disposed As Boolean
            Get
                Return m_Disposed
            End Get
        End Property

        Public ReadOnly Property ModelObject As Object
            Get
                Return m_ModelObject
            End Get
        End Property

        Protected ReadOnly Property ExtraObject As Object()
            Get
                Return m_ExtraObject
            End Get
        End Property

        Public ReadOnly Property ParentViewModel As ComponentViewModel
            Get
                ' The parent is the nearest ComponentViewModel above the owning property; an owner
                ' that is not an ObjectProperty means there is no parent.
                If TypeOf Owner Is ObjectProperty Then
                    Return CType(Owner, ObjectProperty).NearestOwner(Of ComponentViewModel)
                End If
                Return Nothing
            End Get
        End Property

        Public ReadOnly Property RootViewModel As ComponentViewModel
            Get
                ' Climbs recursively until a view model with no parent is reached, which is the
                ' root.
                If ParentViewModel IsNot Nothing Then
                    Return ParentViewModel.RootViewModel
                Else
                    Return Me
                End If
            End Get
        End Property

#End Region

#Region "Events"

        Public Event ViewModelProppertiesChanged(sender As Object, e As EventArgs)

#End Region

#Region "Methods"
        Protected MustOverride Function GetViewModelManager() As ViewModelManager

        Protected Overridable Sub InitializeViewProperties()
            ' Every subscription here is removed in OnReinitializeViewProperties and in Dispose.
            ' Because reinitializing calls this method again, removing first keeps exactly one
            ' subscription.
            AddHandler Me.ViewModelManager.Project.MeasurementSystemChanged, AddressOf OnMeasurementSystemChanged
        End Sub

        Protected Overridable Sub ReinitializeViewProperties()
            OnReinitializeViewProperties()
        End Sub

        Protected Overridable Sub OnReinitializeViewProperties()

            ' Unhooked before InitializeViewProperties hooks it again further down, so repeated
            ' reinitializations do not stack handlers.
            RemoveHandler Me.ViewModelManager.Project.MeasurementSystemChanged, AddressOf OnMeasurementSystemChanged

            For Each bindingObj In m_BindingList
                bindingObj.Dispose()
            Next

            BindingList.Clear()

            For Each prop In Properties

                'Do not remove the name property of the view model
                If prop.Name.Equals("Name") = False Then
                    ' Incoming bindings on the property are disposed before it is removed, so
                    ' nothing keeps pointing at a property that is no longer there.
                    ObjectPropertyBindingHelper.DisposePropertyIncommingBindings(prop, True)
                    RemoveProperty(prop)
                End If
            Next

            ' The rebuild comes first, so listeners of the event see the new property set.
            InitializeViewProperties()
            OnViewModelPropertiesChanged(New EventArgs)
        End Sub

        Protected Sub AddViewModelPropertyWithReference(referenceProp As ObjectProperty, viewModelProp As ObjectProperty)
            AddViewModelPropertyWithReference(referenceProp, viewModelProp, New Attribute() {})
        End Sub

        Protected Sub AddViewModelPropertyWithReference(referenceProp As ObjectProperty, viewModelProp As ObjectProperty, methodeModelToViewConversion As String, methodeoViewToModelConversion As String)
            AddViewModelPropertyWithReference(referenceProp, viewModelProp, New Attribute() {}, methodeModelToViewConversion, methodeoViewToModelConversion)
        End Sub

        Protected Sub AddViewModelPropertyWithReference(referenceProp As ObjectProperty, viewModelProp As ObjectProperty, atts() As Attribute)
            AddViewModelPropertyWithReference(referenceProp, viewModelProp, atts, "", "")
        End Sub

        ''' <summary>
        ''' Order: attributes are attached, units are aligned with the model property, the binding
        ''' is recorded, and only then is the property added to this component.
        ''' </summary>
        Protected Sub AddViewModelPropertyWithReference(referenceProp As ObjectProperty, viewModelProp As ObjectProperty, atts() As Attribute, methodeModelToViewConversion As String, methodeoViewToModelConversion As String)

            For Each att In atts
                viewModelProp.AddAttribute(att)
            Next

            ' Unit alignment happens only when both sides carry units; otherwise only the binding
            ' is made.
            If TypeOf viewModelProp Is IPropertyWithUnits AndAlso TypeOf referenceProp Is IPropertyWithUnits Then
                UpdatePropertyUnit(CType(viewModelProp, IPropertyWithUnits), CType(referenceProp, IPropertyWithUnits))
            End If

            m_BindingList.Add(New PropertyBindingClass(Me, viewModelProp, referenceProp, methodeModelToViewConversion, methodeoViewToModelConversion))
            MyBase.AddProperty(viewModelProp)

            ' The property is tracked by name so that changes to the model object's name also
            ' reach this view model's Name.
            If viewModelProp.Name.Equals("ObjectName") Then
                m_ObjectNameProperty = viewModelProp
                AddNamePropertyHandlers(m_ObjectNameProperty)
            ElseIf viewModelProp.Name.Equals("Name") Then
                m_NameProperty = viewModelProp
                AddNamePropertyHandlers(m_NameProperty)
            End If
        End Sub

        ''' <summary>
        ''' Sets the value, unfreezes the units, applies base and display units, refreezes them,
        ''' notifies a change and sets the value again. Any exception from either value write is
        ''' swallowed.
        ''' </summary>
        Private Sub SetModelUnits(prop As IPropertyWithUnits, baseUnits As Unit, units As Unit, value As Object)

            Try
                'Set the value with the new base unit first to insure safe min/max convertion.
                If value IsNot Nothing Then
                    CType(prop, ObjectProperty).FastSetValue(value)
                End If
            Catch ex As Exception
                'Do nothing.
            End Try

            'Set base / display unit
            prop.FreezeUnits = False
            Try
                ' Without base units, the display units are cleared before SetBaseUnits receives
                ' Nothing.
                If baseUnits Is Nothing Then
                    prop.Units = Nothing

                End If
                prop.SetBaseUnits(baseUnits)
                prop.Units = units
            Finally
                ' Units end frozen and listeners are notified even if setting the units throws.
                prop.FreezeUnits = True

                CType(prop, ObjectProperty).NotifyValueChanged(CType(prop, ObjectProperty), Nothing)
            End Try

            'Ensure value with new unit / atomically.
            Try
                If value IsNot Nothing Then
                    CType(prop, ObjectProperty).FastSetValue(value)
                End If
            Catch ex As Exception
                'Do nothing.
            End Try
        End Sub

        Protected Sub UpdatePropertyUnit(destination As IPropertyWithUnits, source As IPropertyWithUnits)
            ' Same unit Id on both sides: only the value is copied (a Nothing source value leaves
            ' the destination as it is). Otherwise the full unit reset runs. Either way the
            ' destination ends with frozen units.
            If destination.Units IsNot Nothing AndAlso source.Units IsNot Nothing AndAlso destination.Units.Id = source.Units.Id Then
                If CType(source, ObjectProperty).Value IsNot Nothing Then
                    CType(destination, ObjectProperty).FastSetValue(CType(source, ObjectProperty).Value)
                End If
                destination.FreezeUnits = True
            Else
                SetModelUnits(destination, source.BaseUnits, source.Units, CType(source, ObjectProperty).Value)
            End If
        End Sub

        Private Sub AddNamePropertyHandlers(value As ObjectProperty)
            AddHandler value.ValueChanged, AddressOf OnOwnerNameChanged
            AddHandler value.ValueChanging, AddressOf OnOwnerNameChanging
            AddHandler value.ValueChangeCancelled, AddressOf OnOwnerNameChangeCancelled
        End Sub

        Private Sub RemoveNamePropertyHandlers(value As ObjectProperty)
            If (value IsNot Nothing) Then
                RemoveHandler value.ValueChanged, AddressOf OnOwnerNameChanged
                RemoveHandler value.ValueChanging, AddressOf OnOwnerNameChanging
                RemoveHandler value.ValueChangeCancelled, AddressOf OnOwnerNameChangeCancelled
            End If
        End Sub

        Protected Overridable Sub OnOwnerNameChanged(sender As Object, e As PropertyValueChangedEventArgs)
            Try
                ' Only a root event that really changed the value is mirrored, and only when no
                ' mirrored write is in progress. Writing Name raises its own change event, which
                ' finds m_Manual True and stops there.
                If e.RootEvent.ValueChanged AndAlso Not m_Manual Then
                    m_Manual = True
                    Try
                        Me.Name.Value = CType(e.NewValue, String)
                    Finally
                        m_Manual = False
                    End Try
                End If
            Finally
                ' The event is forwarded to this component's listeners even if mirroring the name
                ' throws.
                OnPropertyChanged(e)
            End Try
        End Sub

        Private Sub OnOwnerNameChanging(sender As Object, e As PropertyValueChangingEventArgs)
            ' Changing and cancelled events on the tracked name property are forwarded as this
            ' component's own.
            OnPropertyValueChanging(e)
        End Sub

        Private Sub OnOwnerNameChangeCancelled(sender As Object, e As PropertyValueChangeCancelledEventArgs)
            OnPropertyChangeCancelled(e)
        End Sub

        Protected Overridable Sub Dispose(disposing As Boolean)
            ' The guard makes repeated calls do nothing; the flag is set after the block either
            ' way.
            If m_Disposed = False Then

                RemoveHandler Me.ViewModelManager.Project.MeasurementSystemChanged, AddressOf OnMeasurementSystemChanged

                RemoveNamePropertyHandlers(m_ObjectNameProperty)
                RemoveNamePropertyHandlers(m_NameProperty)

                ' Unregistration is left to the subclass and is not recursive here; nested view
                ' models are handled by the loop below.
                Unregister(False)

                For Each prop In Properties
                    ' Nested view models held as property values are disposed along with this one.
                    If TypeOf prop.Value Is ComponentViewModel Then
                        CType(prop.Value, ComponentViewModel).Dispose()
                    End If
                Next

                For Each bindingObj In m_BindingList
                    bindingObj.Dispose()
                Next
                m_BindingList.Clear()
            End If
            m_Disposed = True
        End Sub

        Public MustOverride Sub Unregister(recursive As Boolean)

        Public Sub Dispose() Implements IDisposable.Dispose
            Dispose(True)
            ' The finalizer is suppressed because all cleanup has already run through
            ' Dispose(True).
            GC.SuppressFinalize(Me)
        End Sub

        Public Overrides Function Clone() As Braretix.Shared.Properties.Component
            Dim result As Braretix.Shared.Properties.Component
            ' The concrete type needs a constructor that accepts the model object alone. Extra
            ' objects are not passed; CopyTo then fills the new instance from this one.
            result = CType(System.Activator.CreateInstance(Me.GetType(), ModelObject), Braretix.Shared.Properties.Component)
            CopyTo(result)
            Return result
        End Function

        ''' <summary>
        ''' Each binding re-runs its own value initialization.
        ''' </summary>
        Friend Sub ReinitializeValues()

            For Each bindingObj In m_BindingList
                bindingObj.InitializeValues()
            Next
        End Sub

        Public Overridable Function GetImage() As Drawing.Image
            ' Image priority: the block named by ResourceBlockInfoAttribute; else
            ' GetInternalImage; else the image of an AdvancedConfigurableResource model; else
            ' Nothing. The last two are recolored under this view model's type.
            If Me.GetType().IsDefined(GetType(ResourceBlockInfoAttribute), True) Then
                ' Only the first ResourceBlockInfoAttribute found, including inherited ones, is
                ' used.
                Dim bio As ResourceBlockInfoAttribute = CType(Me.GetType().GetCustomAttributes(GetType(ResourceBlockInfoAttribute), True)(0), ResourceBlockInfoAttribute)
                Return ConverBlockImageToResourceColorScheme(bio.Block)
            Else
                Dim image = GetInternalImage()
                If image Is Nothing AndAlso TypeOf Me.ModelObject Is AdvancedConfigurableResource Then
                    image = CType(Me.ModelObject, AdvancedConfigurableResource).GetImage
                End If
                If image Is Nothing Then
                    Return Nothing
                End If
                Return GetImage(image, "")
            End If
        End Function

        Protected Function GetImage(image As Drawing.Image, name As String) As Image
            Return ConvertImageToResourceColorScheme(image, name, Me.GetType)
        End Function

        Protected Overridable Function GetInternalImage() As Drawing.Image
            Return Nothing
        End Function

        Private Function ConverBlockImageToResourceColorScheme(block As Block) As Drawing.Image
            Return ConvertImageToResourceColorScheme(block.GetImage, "", block.GetType)
        End Function

        Protected Shared Function ConvertImageToResourceColorScheme(sourceImage As Drawing.Image) As Drawing.Image
            Return ConvertImageToResourceColorScheme(sourceImage, "", Nothing)
        End Function

        ''' <summary>
        ''' A Nothing image gives Nothing, and without the "ChangeImage" customization the image
        ''' comes back unchanged. The key defaults to "ImageReversed". With a type, a stored image
        ''' under that key is returned; otherwise the image is recolored and stored. For example, a
        ''' second call for the same type returns the stored image even when a different source
        ''' image is passed.
        ''' </summary>
        Private Shared Function ConvertImageToResourceColorScheme(sourceImage As Drawing.Image, name As String, associatedObjectType As Type) As Drawing.Image
            If sourceImage Is Nothing Then
                Return Nothing
            End If

            If Not CustomizablePropertyManager.Exists(GetType(Block), "ChangeImage") Then
                Return sourceImage
            End If

            Dim pName As String
            If Not String.IsNullOrEmpty(name) Then
                pName = name
            Else
                pName = "ImageReversed"
            End If

            If Not associatedObjectType Is Nothing AndAlso CustomizablePropertyManager.Exists(associatedObjectType, pName) Then
                Return CType(CustomizablePropertyManager.GetPropertyValue(associatedObjectType, pName), Drawing.Image)
            Else
                ' Recoloring uses black unless the block settings supply a color.
                Dim colorToChange As Color = Color.Black
                If CustomizablePropertyManager.Exists(GetType(Block), "ChangeBlockImageColorInTree") Then
                    colorToChange = CType(CustomizablePropertyManager.GetPropertyValue(GetType(Block), "BlockImageColorInTree"), Color)
                End If
                Dim img = ImageTools.ConvertToColor(CType(sourceImage, Bitmap), colorToChange)
                If Not associatedObjectType Is Nothing Then
                    CustomizablePropertyManager.AddPropertyValue(associatedObjectType, pName, img)
                End If
                Return img
            End If
        End Function

        Protected Sub OnViewModelPropertiesChanged(e As EventArgs)
            RaiseEvent ViewModelProppertiesChanged(Me, e)
        End Sub

        Protected Overridable Sub ChangeMeasurementSystem(newMeasure As Network.Data.MeasurementSystem)
            ' Only bindings whose model side can change measurement system and whose view side has
            ' units are re-synced; Manual marks the binding while the view property is updated.
            For Each bindingObject In BindingList
                If TypeOf bindingObject.ModelProperty Is IChangeableMeasurementSystem Then
                    If TypeOf bindingObject.ViewProperty Is IPropertyWithUnits Then
                        bindingObject.Manual = True
                        UpdatePropertyUnit(CType(bindingObject.ViewProperty, IPropertyWithUnits), CType(bindingObject.ModelProperty, IPropertyWithUnits))
                        bindingObject.Manual = False
                    End If
                End If
            Next
        End Sub

        Private Sub OnMeasurementSystemChanged(sender As Object, e As EventArgs)
            ' The project's current system is read at event time rather than taken from the event
            ' arguments.
            ChangeMeasurementSystem(ViewModelManager.Project.MeasurementSystem)
        End Sub

        ''' <summary>
        ''' The base filters nothing and returns False for every exception; subclasses may override
        ''' it to return True for particular cases.
        ''' </summary>
        Public Overridable Function FilterErrorWhenViewModelValueChanged(ex As Exception, e As PropertyValueChangedEventArgs) As Boolean
            Return False
        End Function

#End Region

    End Class
End Namespace
