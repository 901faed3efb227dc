' Builds the property-grid view models for a BACnet notification class and for each of its
' recipient destinations. The class view model maps its three transition priorities onto the
' model's Priority elements and mirrors the model's Destinations as a Recipients collection of
' recipient view models obtained through ViewModelManager; CreateObject and RemoveObject add or
' remove destinations on the model. Each recipient view model wraps one BacnetDestinationProperty
' and shows its valid days, time window, process identifier, notification type, transitions and
' recipient. Some of these are converted between model and view form by named callbacks. Every
' property getter looks up an entry that InitializeViewProperties registers under the same string
' name, so the names in both places must match.
Imports System.ComponentModel
Imports Braretix.Shared.Properties
Imports System.Configuration
Imports Braretix.Shared.Runtime
Imports Braretix.Gpl.Model.Configuration.Common.ViewModel
Imports Braretix.Gpl.Model.Configuration.Bacnet

Namespace Configuration.Bacnet.ViewModel

    Public Class BacnetNotificationClassViewModel
        Inherits BacnetObjectResourceViewModel
        Implements IBacnetUINodeSubObjectManager

#Region "IBacnetObject"

        ''' <summary>
        ''' Fixed object type for this view model, whatever model resource it wraps.
        ''' </summary>
        Overrides ReadOnly Property ObjectType As Network.Data.Bacnet.ObjectType
            Get
                Return Network.Data.Bacnet.ObjectType.NotificationClass
            End Get
        End Property

#End Region

#Region "Properties"


        ''' <summary>
        ''' Range limits the value to 0..255, the span of a byte; 255 is also the default.
        ''' </summary>
        <Category("Class Configuration")> _
        <DisplayName("To offnormal priority")> _
        <DefaultValueAttribute(255)> _
        <Range(0, System.Byte.MaxValue)> _
        Public ReadOnly Property ToOffNormalPriority As GenericProperty(Of Integer)
            Get
                Return Properties("ToOffNormalPriority")
            End Get
        End Property

        <Category("Class Configuration")> _
        <DisplayName("To fault priority")> _
        <DefaultValueAttribute(255)> _
        <Range(0, System.Byte.MaxValue)> _
        Public ReadOnly Property ToFaultPriority As GenericProperty(Of Integer)
            Get
                Return Properties("ToFaultPriority")
            End Get
        End Property

        <Category("Class Configuration")> _
        <DisplayName("To normal priority")> _
        <DefaultValueAttribute(255)> _
        <Range(0, System.Byte.MaxValue)> _
        Public ReadOnly Property ToNormalPriority As GenericProperty(Of Integer)
            Get
                Return Properties("ToNormalPriority")
            End Get
        End Property

        <Category("Class Configuration")> _
        <DisplayName("Ack required")> _
        <GroupProperties()> _
        Public ReadOnly Property AckRequired As GenericProperty(Of BacnetTransitionsPropertyViewModel)
            Get
                Return Properties("AckRequired")
            End Get
        End Property


        ''' <summary>
        ''' Hidden from the grid and from operational views; its contents are managed through
        ''' CreateObject and RemoveObject instead of being edited directly.
        ''' </summary>
        <Category("Recipients")> _
        <Operational(False, PropertyOperationState.Invisible)> _
        <Browsable(False)> _
        Public ReadOnly Property Recipients As GenericProperty(Of ObjectPropertyContainerCollection(Of BacnetNotificationRecipientViewModel))
            Get
                Return Properties("Recipients")
            End Get
        End Property

#End Region

#Region "Constructors"

        Public Sub New(owner As AdvancedConfigurableResource)
            MyBase.New(owner)
        End Sub

#End Region

#Region "Methods"

        Protected Overrides Sub InitializeViewProperties()
            MyBase.InitializeViewProperties()

            Dim model = CType(Me.ModelResource, BacnetNotificationClassResource)

            ' The model's Priority array is ordered to-offnormal, to-fault, to-normal by index?
            ' No: it is ordered 0 = to-normal, 1 = to-fault, 2 = to-offnormal, which is the
            ' reverse of the order the properties are declared in above, so each element is bound
            ' here by explicit index.
            Me.AddViewModelPropertyWithReference(model.Priority.Elements(0), New GenericProperty(Of Integer)(Me, "ToNormalPriority"))
            Me.AddViewModelPropertyWithReference(model.Priority.Elements(1), New GenericProperty(Of Integer)(Me, "ToFaultPriority"))
            Me.AddViewModelPropertyWithReference(model.Priority.Elements(2), New GenericProperty(Of Integer)(Me, "ToOffNormalPriority"))


            ' Recipients has no single model property behind it (reference is Nothing); it starts
            ' as an empty collection that is filled from the model's Destinations below.
            Me.AddViewModelPropertyWithReference(Nothing, New GenericProperty(Of ObjectPropertyContainerCollection(Of BacnetNotificationRecipientViewModel))(Me, "Recipients", New ObjectPropertyContainerCollection(Of BacnetNotificationRecipientViewModel)()))

            ' AckRequired is not bound value-to-value; it holds the view model that
            ' ViewModelManager returns for the model's AckRequired transitions, shown as grouped
            ' sub-properties.
            Me.AddViewModelPropertyWithReference(Nothing, New GenericProperty(Of BacnetTransitionsPropertyViewModel)(Me, "AckRequired", CType(ViewModelManager.GetViewModelObject(CType(Me.ModelResource, BacnetNotificationClassResource).AckRequired), BacnetTransitionsPropertyViewModel)))

            ' Cleared before filling so that Recipients holds exactly one view model per model
            ' destination, in the model's order.
            Me.Recipients.Value.Clear()

            For Each objProp As BacnetDestinationProperty In model.Destinations.Elements
                Me.Recipients.Value.Add(CType(ViewModelManager.GetViewModelObject(objProp), BacnetNotificationRecipientViewModel))
            Next

        End Sub

        ''' <summary>
        ''' Creates a new destination on the model with a generated name and appends its view model
        ''' to Recipients, so the model list and the view list grow together.
        ''' </summary>
        Public Sub CreateObject(collection As System.Collections.IList) Implements IBacnetUINodeSubObjectManager.CreateObject
            Dim model = CType(Me.ModelResource, BacnetNotificationClassResource)

            Dim destinationName As String = GeteDestinatioName()
            Dim destProp = New BacnetDestinationProperty(model, destinationName)
            ' The generated name is passed to the constructor and also written into
            ' DestinationName, which is the value the recipient's Name property is bound to.
            destProp.DestinationName.Value = destinationName

            model.Destinations.Add(destProp)

            Me.Recipients.Value.Add(CType(ViewModelManager.GetViewModelObject(destProp), BacnetNotificationRecipientViewModel))

        End Sub

        ''' <summary>
        ''' Proposes a "Destination N" name by starting at the recipient count plus one and stepping
        ''' N downward while a recipient already uses that name. Example: recipients named
        ''' "Destination 1" and "Destination 3" give a start of 3, which is taken, so the result is
        ''' "Destination 2".
        ''' </summary>
        Private Function GeteDestinatioName() As String
            Dim namesList As New List(Of String)

            Dim index As Integer = Recipients.Value.Count + 1


            For Each item In Recipients.Value
                namesList.Add(item.Name.Value)
            Next

            While namesList.Contains("Destination " & index)
                index -= 1
            End While


            Return "Destination " & index
        End Function

        ''' <summary>
        ''' Removes the destination behind the given recipient view model from the model's
        ''' Destinations; element must be a BacnetNotificationRecipientViewModel or the cast throws.
        ''' </summary>
        Public Sub RemoveObject(element As Common.ViewModel.ComponentViewModel, collection As System.Collections.IList) Implements IBacnetUINodeSubObjectManager.RemoveObject
            Dim model = CType(Me.ModelResource, BacnetNotificationClassResource)
            Dim objectElement = CType(element, BacnetNotificationRecipientViewModel)
            model.Destinations.Remove(objectElement.ModelProperty)
        End Sub

        ''' <summary>
        ''' On disposal, each recipient view model is disposed and the list emptied before the base
        ''' class runs its own cleanup.
        ''' </summary>
        Protected Overrides Sub Dispose(disposing As Boolean)
            If disposing Then
                If Me.Recipients.Value IsNot Nothing Then
                    For Each prop As BacnetNotificationRecipientViewModel In Me.Recipients.Value
                        prop.Dispose()
                    Next
                    Me.Recipients.Value.Clear()
                End If
            End If

            MyBase.Dispose(disposing)
        End Sub

        ''' <summary>
        ''' Icon is looked up by key in the BlockImages resources.
        ''' </summary>
        Protected Overrides Function GetInternalImage() As Drawing.Image
            Return CType(ResourceObjectStore.GetResourceObject("NotificationClass", "BlockImages", My.Resources.BlockImages.ResourceManager), System.Drawing.Image)
        End Function

#End Region


    End Class

    ''' <summary>
    ''' View model for one destination of a notification class, bound to a single
    ''' BacnetDestinationProperty.
    ''' </summary>
    Public Class BacnetNotificationRecipientViewModel
        Inherits ResourcePropertyViewModel

#Region "Variables"

        ''' <summary>
        ''' Keeps Name and the model's DestinationName in step; held so it can be disposed with this
        ''' view model.
        ''' </summary>
        Private m_PropertyNameBinding As PropertyBindingClass

#End Region

#Region "Properties"

        ''' <summary>
        ''' Typed access to the wrapped model object; RemoveObject in the class view model uses it
        ''' to find the destination to remove.
        ''' </summary>
        Public ReadOnly Property ModelProperty As BacnetDestinationProperty
            Get
                Return CType(Me.ModelObject, BacnetDestinationProperty)
            End Get
        End Property

        ''' <summary>
        ''' Overridden only to attach recipient-specific attributes, such as the 32-character limit,
        ''' to the inherited Name.
        ''' </summary>
        <Category("General")> _
        <DisplayName("Object name")> _
        <Operational(True)> _
        <MaxLength(32)> _
        Public Overrides ReadOnly Property Name As GenericProperty(Of String)
            Get
                Return MyBase.Name
            End Get
        End Property

        <Category("Configuration")> _
        <DisplayName("Days of week")> _
        <GroupProperties()> _
        Public ReadOnly Property DayOfWeek As GenericProperty(Of BacnetDaysOfWeekPropertyViewModel)
            Get
                Return Properties("DayOfWeek")
            End Get
        End Property

        ''' <summary>
        ''' The pattern accepts hours 0 to 23 with an optional leading zero and always two minute
        ''' digits, e.g. "7:05" or "23:59", and the split in OnViewTimeValueChanged depends on this
        ''' colon format.
        ''' </summary>
        <Category("Configuration")> _
        <DisplayName("Start time")> _
        <DefaultValueAttribute("00:00")> _
        <RegexValidator("^(?:0?[0-9]|1[0-9]|2[0-3]):[0-5][0-9]$", "Invalid time format")> _
        Public ReadOnly Property StartTime As GenericProperty(Of String)
            Get
                Return Properties("StartTime")
            End Get
        End Property

        <Category("Configuration")> _
        <DisplayName("End time")> _
        <DefaultValueAttribute("23:59")> _
        <RegexValidator("^(?:0?[0-9]|1[0-9]|2[0-3]):[0-5][0-9]$", "Invalid time format")> _
        Public ReadOnly Property EndTime As GenericProperty(Of String)
            Get
                Return Properties("EndTime")
            End Get
        End Property

        <Category("Configuration")> _
        <DisplayName("Process identifier")> _
        <DefaultValueAttribute(0)> _
        Public ReadOnly Property ProcessIdentifier As GenericProperty(Of Integer)
            Get
                Return Properties("ProcessIdentifier")
            End Get
        End Property


        ''' <summary>
        ''' Shown as an enum although the model stores a Boolean; the two callbacks below translate
        ''' between them.
        ''' </summary>
        <Category("Configuration")> _
        <DisplayName("Notifications")> _
        <DefaultValueAttribute(BacnetNotificationType.Confirmed)> _
        Public ReadOnly Property NotificationType As GenericProperty(Of BacnetNotificationType)
            Get
                Return Properties("NotificationType")
            End Get
        End Property

        <Category("Configuration")> _
        <DisplayName("Transitions")> _
        <GroupProperties()> _
        Public ReadOnly Property TransitionEnable As GenericProperty(Of BacnetTransitionsPropertyViewModel)
            Get
                Return Properties("TransitionEnable")
            End Get
        End Property


        ''' <summary>
        ''' MergeInParent shows the recipient's own properties inline under this destination.
        ''' </summary>
        <Category("Recipient")> _
        <MergeInParent()> _
        Public ReadOnly Property Recipient As GenericProperty(Of BacnetRecipientViewModel)
            Get
                Return Properties("Recipient")
            End Get
        End Property

#End Region

#Region "Constructors"

        Public Sub New(prop As BacnetDestinationProperty)
            MyBase.New(prop)
        End Sub

#End Region

#Region "Methods"

        Protected Overrides Sub InitializeViewProperties()
            MyBase.InitializeViewProperties()

            Dim model = TryCast(Me.ModelObject, BacnetDestinationProperty)

            'Name
            m_PropertyNameBinding = New PropertyBindingClass(Me, Me.Name, model.DestinationName)

            ' Valid days are shown through the view model ViewModelManager returns for
            ' model.ValidDays, not through a direct value binding.
            Me.AddViewModelPropertyWithReference(Nothing, New GenericProperty(Of BacnetDaysOfWeekPropertyViewModel)(Me, "DayOfWeek", CType(ViewModelManager.GetViewModelObject(model.ValidDays), BacnetDaysOfWeekPropertyViewModel)))
            ' The model holds time as a TimeProperty with Hour and Minute, while the view shows a
            ' string, so the named callbacks convert in each direction.
            Me.AddViewModelPropertyWithReference(model.FromTime, New GenericProperty(Of String)(Me, "StartTime"), "OnModelTimeValueChanged", "OnViewTimeValueChanged")
            Me.AddViewModelPropertyWithReference(model.ToTime, New GenericProperty(Of String)(Me, "EndTime"), "OnModelTimeValueChanged", "OnViewTimeValueChanged")

            Me.AddViewModelPropertyWithReference(model.ProcessIdentifier, New GenericProperty(Of Integer)(Me, "ProcessIdentifier"))


            ' Confirmed maps to True and Unconfirmed to False on IssueConfirmedNotifications.
            Me.AddViewModelPropertyWithReference(model.IssueConfirmedNotifications, New GenericProperty(Of BacnetNotificationType)(Me, "NotificationType"), "OnModelNotificationTypeValueChanged", "OnViewNotificationTypeValueChanged")

            Me.AddViewModelPropertyWithReference(Nothing, New GenericProperty(Of BacnetTransitionsPropertyViewModel)(Me, "TransitionEnable", CType(ViewModelManager.GetViewModelObject(model.EventTransitionBits), BacnetTransitionsPropertyViewModel)))

            ' Sets the starting enum value from the model's current Boolean so the grid shows the
            ' right choice straight away.
            Me.NotificationType.Value = If(model.IssueConfirmedNotifications.Value, BacnetNotificationType.Confirmed, BacnetNotificationType.Unconfirmed)

            Me.AddViewModelPropertyWithReference(Nothing, New GenericProperty(Of BacnetRecipientViewModel)(Me, "Recipient", CType(ViewModelManager.GetViewModelObject(model.Recipient), BacnetRecipientViewModel)))
            ' The nested recipient's own Name is hidden, since this view model already shows the
            ' destination name.
            Me.Recipient.Value.Name.AddAttribute(New BrowsableAttribute(False))
            ' Limits the recipient type choices to those returned by
            ' OnQuerySupportedRecipientTypes.
            Me.Recipient.Value.RecipientType.AddAttribute(New CustomEnumProviderAttribute(AddressOf Me.OnQuerySupportedRecipientTypes, True))
        End Sub

        ''' <summary>
        ''' Formats the model's hour and minute as two-digit fields, e.g. hour 7 and minute 5 give
        ''' "07:05".
        ''' </summary>
        Private Sub OnModelTimeValueChanged(viewProp As ObjectProperty, modelProp As ObjectProperty)
            Dim timeProp As TimeProperty = DirectCast(modelProp, TimeProperty)

            viewProp.FastSetValue(String.Format("{0:D2}:{1:D2}", CInt(timeProp.Hour.Value), CInt(timeProp.Minute.Value)))
        End Sub

        ''' <summary>
        ''' Parses the view string back into hour and minute, e.g. "7:05" sets Hour to 7 and Minute
        ''' to 5; a string without a colon has no second token and throws.
        ''' </summary>
        Private Sub OnViewTimeValueChanged(viewProp As ObjectProperty, modelProp As ObjectProperty)
            Dim timeProp As TimeProperty = DirectCast(modelProp, TimeProperty)

            Dim tokens() As String = viewProp.Value.ToString().Split(":"c)

            timeProp.Hour.FastSetValue(CInt(tokens(0)))
            timeProp.Minute.FastSetValue(CInt(tokens(1)))
        End Sub

        ''' <summary>
        ''' A True model value shows as Confirmed and False as Unconfirmed.
        ''' </summary>
        Private Sub OnModelNotificationTypeValueChanged(viewProp As ObjectProperty, modelProp As ObjectProperty)
            viewProp.FastSetValue(CType(If(CBool(modelProp.Value), BacnetNotificationType.Confirmed, BacnetNotificationType.Unconfirmed), BacnetNotificationType))
        End Sub

        ''' <summary>
        ''' Any enum value other than Confirmed is stored as False.
        ''' </summary>
        Private Sub OnViewNotificationTypeValueChanged(viewProp As ObjectProperty, modelProp As ObjectProperty)
            modelProp.FastSetValue(CType(viewProp.Value, BacnetNotificationType) = BacnetNotificationType.Confirmed)
        End Sub

        ''' <summary>
        ''' Offers exactly two recipient types, Device and Address, each labelled by its enum member
        ''' description.
        ''' </summary>
        Private Function OnQuerySupportedRecipientTypes() As List(Of PropertyEnumMember)
            Dim valueList As New List(Of PropertyEnumMember)

            valueList.Add(New PropertyEnumMember(BacnetRecipientType.Device, Braretix.Shared.Tools.EnumTools.GetEnumMemberDescription(GetType(BacnetRecipientType), BacnetRecipientType.Device)))
            valueList.Add(New PropertyEnumMember(BacnetRecipientType.Address, Braretix.Shared.Tools.EnumTools.GetEnumMemberDescription(GetType(BacnetRecipientType), BacnetRecipientType.Address)))

            Return valueList
        End Function

        ''' <summary>
        ''' Releases the name binding once and sets it to Nothing, so a second call does not dispose
        ''' it again.
        ''' </summary>
        Protected Overrides Sub Dispose(disposing As Boolean)
            If disposing Then
                If m_PropertyNameBinding IsNot Nothing Then
                    m_PropertyNameBinding.Dispose()
                    m_PropertyNameBinding = Nothing
                End If
            End If

            MyBase.Dispose(disposing)
        End Sub

#End Region

    End Class

End Namespace
