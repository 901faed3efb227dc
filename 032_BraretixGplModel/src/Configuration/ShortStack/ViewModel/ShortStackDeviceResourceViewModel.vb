' Presents a ShortStack real-time clock resource as a "Device" object in a property editor, mainly
' its daylight-saving rules. InitializeViewProperties pairs each view property with a clock model
' property through AddViewModelPropertyWithReference. The month, week and day pairs pass through
' OnModelPropertyValueChanged and OnViewPropertyValueChanged, which convert between enum tree node
' numbers and plain integers. The model's DstEnabled change event drives OnEnableValueChanged,
' which opens or locks every property whose name starts with "Dst". That subscription is made at
' the end of initialization and is removed again on reinitialization and on disposal.
Imports System.ComponentModel
Imports Braretix.Gpl.Model.Configuration.Common

Namespace Configuration.ShortStack.ViewModel
    <DisplayName("Device")>
    Public Class ShortStackDeviceResourceViewModel
        Inherits ShortStackResourceViewModel
        Implements ICovSubscribableObject


        ''' <summary>
        ''' Checks Contains before indexing, so a device without a "CovMinSendTime" entry yields
        ''' Nothing and interface callers must handle that case.
        ''' </summary>
        Private ReadOnly Property ICovSubscribableObject_CovMinSendTime As [Shared].Properties.ObjectProperty Implements ICovSubscribableObject.CovMinSendTime
            Get
                Dim res As [Shared].Properties.ObjectProperty = Nothing
                If Properties.Contains("CovMinSendTime") Then
                    res = Properties("CovMinSendTime")
                End If
                Return res
            End Get
        End Property

        ''' <summary>
        ''' Same lookup as the minimum send time: the result is Nothing unless an entry named
        ''' "CovPeriod" exists.
        ''' </summary>
        Private ReadOnly Property ICovSubscribableObject_CovPeriod As [Shared].Properties.ObjectProperty Implements ICovSubscribableObject.CovPeriod
            Get
                Dim res As [Shared].Properties.ObjectProperty = Nothing
                If Properties.Contains("CovPeriod") Then
                    res = Properties("CovPeriod")
                End If
                Return res
            End Get
        End Property

        ''' <summary>
        ''' Registered with no model reference in InitializeViewProperties, so this value lives only
        ''' in the view model and is not written to the clock resource.
        ''' </summary>
        <CategoryAttribute("Action")>
        <DisplayName("Date/Time")>
        Public ReadOnly Property DateTime As [Shared].Properties.GenericProperty(Of String)
            Get
                Return CType(Properties("DateTime"), [Shared].Properties.GenericProperty(Of String))
            End Get
        End Property

        <CategoryAttribute("Configuration")>
        <DisplayName("Enable Daylight Saving Time")>
        Public ReadOnly Property Enable As [Shared].Properties.GenericProperty(Of Boolean)
            Get
                Return CType(Properties("Enable"), [Shared].Properties.GenericProperty(Of Boolean))
            End Get
        End Property

        ''' <summary>
        ''' The property carries TimeMinute units from its creation in InitializeViewProperties,
        ''' where FreezeUnits is turned on afterwards; the 0–60 range applies to its integer value.
        ''' </summary>
        <CategoryAttribute("Configuration")>
        <DisplayName("Offset")>
        <[Shared].Properties.Range(0, 60)>
        Public ReadOnly Property DstMinuteOffset As Network.Data.PropertyWithUnits(Of Integer)
            Get
                Return CType(Properties("DstMinuteOffset"), Network.Data.PropertyWithUnits(Of Integer))
            End Get
        End Property

        ''' <summary>
        ''' Choices come from the provider named by string, so the stored integer is a MonthOfYear
        ''' value, and renaming OnQueryMonthEnumMembers breaks this reference.
        ''' </summary>
        <CategoryAttribute("Configuration")>
        <DisplayName("Start month")>
        <[Shared].Properties.CustomEnumProvider("OnQueryMonthEnumMembers", False, True)>
        Public ReadOnly Property DstMonthStart As [Shared].Properties.GenericProperty(Of Integer)
            Get
                Return CType(Properties("DstMonthStart"), [Shared].Properties.GenericProperty(Of Integer))
            End Get
        End Property

        <CategoryAttribute("Configuration")>
        <DisplayName("Stop month")>
        <[Shared].Properties.CustomEnumProvider("OnQueryMonthEnumMembers", False, True)>
        Public ReadOnly Property DstMonthStop As [Shared].Properties.GenericProperty(Of Integer)
            Get
                Return CType(Properties("DstMonthStop"), [Shared].Properties.GenericProperty(Of Integer))
            End Get
        End Property

        ''' <summary>
        ''' Choices are WeekRankOfMonth values supplied by OnQueryWeekRankEnumMembers, which is
        ''' found by this string name.
        ''' </summary>
        <CategoryAttribute("Configuration")>
        <DisplayName("Start week")>
        <[Shared].Properties.CustomEnumProvider("OnQueryWeekRankEnumMembers", False, True)>
        Public ReadOnly Property DstWeekStart As [Shared].Properties.GenericProperty(Of Integer)
            Get
                Return CType(Properties("DstWeekStart"), [Shared].Properties.GenericProperty(Of Integer))
            End Get
        End Property

        <CategoryAttribute("Configuration")>
        <DisplayName("Stop week")>
        <[Shared].Properties.CustomEnumProvider("OnQueryWeekRankEnumMembers", False, True)>
        Public ReadOnly Property DstWeekStop As [Shared].Properties.GenericProperty(Of Integer)
            Get
                Return CType(Properties("DstWeekStop"), [Shared].Properties.GenericProperty(Of Integer))
            End Get
        End Property

        ''' <summary>
        ''' Choices come from System.DayOfWeek, so 0 means Sunday and 6 means Saturday.
        ''' </summary>
        <CategoryAttribute("Configuration")>
        <DisplayName("Start day")>
        <[Shared].Properties.CustomEnumProvider("OnQueryWeekEnumMembers", False, True)>
        Public ReadOnly Property DstDayStart As [Shared].Properties.GenericProperty(Of Integer)
            Get
                Return CType(Properties("DstDayStart"), [Shared].Properties.GenericProperty(Of Integer))
            End Get
        End Property

        <CategoryAttribute("Configuration")>
        <DisplayName("Stop day")>
        <[Shared].Properties.CustomEnumProvider("OnQueryWeekEnumMembers", False, True)>
        Public ReadOnly Property DstDayStop As [Shared].Properties.GenericProperty(Of Integer)
            Get
                Return CType(Properties("DstDayStop"), [Shared].Properties.GenericProperty(Of Integer))
            End Get
        End Property

        ''' <summary>
        ''' Hour and minute values are plain integers bound straight to the model, without the
        ''' conversion callbacks used for month, week and day.
        ''' </summary>
        <[Shared].Properties.Range(0, 23)>
        <CategoryAttribute("Configuration")>
        <DisplayName("Start hour")>
        Public ReadOnly Property DstHourStart As [Shared].Properties.GenericProperty(Of Integer)
            Get
                Return CType(Properties("DstHourStart"), [Shared].Properties.GenericProperty(Of Integer))
            End Get
        End Property

        <[Shared].Properties.Range(0, 23)>
        <CategoryAttribute("Configuration")>
        <DisplayName("Stop hour")>
        Public ReadOnly Property DstHourStop As [Shared].Properties.GenericProperty(Of Integer)
            Get
                Return CType(Properties("DstHourStop"), [Shared].Properties.GenericProperty(Of Integer))
            End Get
        End Property

        <[Shared].Properties.Range(0, 59)>
        <CategoryAttribute("Configuration")>
        <DisplayName("Start minute")>
        Public ReadOnly Property DstMinuteStart As [Shared].Properties.GenericProperty(Of Integer)
            Get
                Return CType(Properties("DstMinuteStart"), [Shared].Properties.GenericProperty(Of Integer))
            End Get
        End Property

        <[Shared].Properties.Range(0, 59)>
        <CategoryAttribute("Configuration")>
        <DisplayName("Stop minute")>
        Public ReadOnly Property DstMinuteStop As [Shared].Properties.GenericProperty(Of Integer)
            Get
                Return CType(Properties("DstMinuteStop"), [Shared].Properties.GenericProperty(Of Integer))
            End Get
        End Property

        ''' <summary>
        ''' InitializeViewProperties later casts ModelResource to ShortStackRealTimeClockResource,
        ''' so this view model relies on receiving that type here.
        ''' </summary>
        Public Sub New(ByVal value As ShortStackRealTimeClockResource)
            MyBase.New(value)
        End Sub

        Protected Overrides Sub InitializeViewProperties()
            ' Base properties are set up first; the Dst entries added below are the ones
            ' OnEnableValueChanged later scans.
            MyBase.InitializeViewProperties()

            Dim rtc As ShortStackRealTimeClockResource = CType(ModelResource, ShortStackRealTimeClockResource)

            ' Nothing as the model reference means the date/time is not tied to any clock
            ' property.
            AddViewModelPropertyWithReference(Nothing, New [Shared].Properties.GenericProperty(Of String)(Me, "DateTime"))

            AddViewModelPropertyWithReference(rtc.DstEnabled, New [Shared].Properties.GenericProperty(Of Boolean)(Me, "Enable"))
            AddViewModelPropertyWithReference(rtc.DstMinuteOffset, New Network.Data.PropertyWithUnits(Of Integer)(Me, "DstMinuteOffset", Network.Data.Units.EngineeringUnits.TimeMinute))
            ' Month, week and day go through the two named callbacks, so an EnumTreeNode model
            ' value is exchanged as its NumericValue; the callbacks are found by these strings,
            ' which must match the private method names.
            AddViewModelPropertyWithReference(rtc.DstMonthStart, New [Shared].Properties.GenericProperty(Of Integer)(Me, "DstMonthStart"), "OnModelPropertyValueChanged", "OnViewPropertyValueChanged")
            AddViewModelPropertyWithReference(rtc.DstWeekStart, New [Shared].Properties.GenericProperty(Of Integer)(Me, "DstWeekStart"), "OnModelPropertyValueChanged", "OnViewPropertyValueChanged")
            AddViewModelPropertyWithReference(rtc.DstDayStart, New [Shared].Properties.GenericProperty(Of Integer)(Me, "DstDayStart"), "OnModelPropertyValueChanged", "OnViewPropertyValueChanged")
            AddViewModelPropertyWithReference(rtc.DstHourStart, New [Shared].Properties.GenericProperty(Of Integer)(Me, "DstHourStart"))
            AddViewModelPropertyWithReference(rtc.DstMinuteStart, New [Shared].Properties.GenericProperty(Of Integer)(Me, "DstMinuteStart"))
            AddViewModelPropertyWithReference(rtc.DstMonthStop, New [Shared].Properties.GenericProperty(Of Integer)(Me, "DstMonthStop"), "OnModelPropertyValueChanged", "OnViewPropertyValueChanged")
            AddViewModelPropertyWithReference(rtc.DstWeekStop, New [Shared].Properties.GenericProperty(Of Integer)(Me, "DstWeekStop"), "OnModelPropertyValueChanged", "OnViewPropertyValueChanged")
            AddViewModelPropertyWithReference(rtc.DstDayStop, New [Shared].Properties.GenericProperty(Of Integer)(Me, "DstDayStop"), "OnModelPropertyValueChanged", "OnViewPropertyValueChanged")
            AddViewModelPropertyWithReference(rtc.DstHourStop, New [Shared].Properties.GenericProperty(Of Integer)(Me, "DstHourStop"))
            AddViewModelPropertyWithReference(rtc.DstMinuteStop, New [Shared].Properties.GenericProperty(Of Integer)(Me, "DstMinuteStop"))
            ' Set only after the offset is registered, because the DstMinuteOffset getter reads
            ' the property back from Properties.
            DstMinuteOffset.FreezeUnits = True

            ' The display name is fixed to "Device" for every instance.
            ObjectName.Value = "Device"

            ' Hide "ObjectName" property
            CType(ObjectName, [Shared].Properties.ObjectMember).AddAttribute(New [Shared].Properties.OperationalAttribute(False))

            ' Applies the current Enable state once before subscribing, so the Dst properties
            ' start locked or open without waiting for a change event.
            OnEnableValueChanged(Me, Nothing)

            AddLonWorksProperties()
            ' Subscribed last, after every property exists; without the matching removal, a
            ' repeated InitializeViewProperties would attach the handler a second time and it
            ' would run twice per change.
            AddHandler rtc.DstEnabled.ValueChanged, AddressOf OnEnableValueChanged
        End Sub

        Protected Overrides Sub OnReinitializeViewProperties()
            ' Unsubscribes before the base rebuilds the view, so the next initialization's
            ' AddHandler leaves only one subscription.
            RemoveHandler CType(ModelResource, ShortStackRealTimeClockResource).DstEnabled.ValueChanged, AddressOf OnEnableValueChanged
            MyBase.OnReinitializeViewProperties()
        End Sub

        Protected Overrides Sub Dispose(ByVal disposing As Boolean)
            ' The Disposed guard stops a second Dispose from removing the handler again, and the
            ' removal runs before the base teardown.
            If (Not MyBase.Disposed) Then
                RemoveHandler CType(ModelResource, ShortStackRealTimeClockResource).DstEnabled.ValueChanged, AddressOf OnEnableValueChanged
            End If
            MyBase.Dispose(disposing)
        End Sub

#Disable Warning IDE0060 ' Supprimer le paramètre inutilisé
        ''' <summary>
        ''' Ignores both arguments and reads Enable.Value, which is why the initializer can call it
        ''' with Me and Nothing.
        ''' </summary>
        Private Sub OnEnableValueChanged(ByVal sender As Object, ByVal e As [Shared].Properties.PropertyValueChangedEventArgs)
#Enable Warning IDE0060 ' Supprimer le paramètre inutilisé
            ' Allow setting to target properties only if the device's daylight saving is enabled
            Dim attr As [Shared].Properties.OperationalAttribute
            ' When enabled, the Dst properties get a plain operational attribute; when disabled,
            ' they are marked non-operational with NoAccess. One attribute instance is shared by
            ' every matching property.
            If (Enable.Value) Then
                attr = New [Shared].Properties.OperationalAttribute(True)
            Else
                attr = New [Shared].Properties.OperationalAttribute(False, [Shared].Properties.PropertyOperationState.NoAccess)
            End If
            For Each prop As [Shared].Properties.ObjectProperty In Properties
                ' Prefix match: every property from DstMinuteOffset to DstMinuteStop follows the
                ' toggle, while Enable and DateTime, lacking the prefix, stay editable, so a new
                ' daylight-saving property must keep the "Dst" prefix to be locked with the
                ' others.
                If (prop.Name.StartsWith("Dst")) Then
                    CType(prop, [Shared].Properties.ObjectMember).AddAttribute(attr)
                End If
            Next
        End Sub

        ''' <summary>
        ''' Model to view: an EnumTreeNode value is converted with CInt, which rounds to the nearest
        ''' integer with ties to even (3.0 gives 3, 2.5 gives 2); any other model value is copied
        ''' unchanged with FastSetValue.
        ''' </summary>
        Private Sub OnModelPropertyValueChanged(ByVal viewProp As [Shared].Properties.ObjectProperty, ByVal modelProp As [Shared].Properties.ObjectProperty)
            If (TypeOf modelProp Is Network.Data.Lon.Drf.EnumTreeNode) Then
                viewProp.Value = CInt(CType(modelProp, Network.Data.Lon.Drf.EnumTreeNode).NumericValue)
            Else
                viewProp.FastSetValue(modelProp.Value)
            End If
        End Sub

        ''' <summary>
        ''' View to model: the integer choice is written back as a Double NumericValue, so selecting
        ''' 4 stores 4.0, and whole numbers survive a round trip through both callbacks.
        ''' </summary>
        Private Sub OnViewPropertyValueChanged(ByVal viewProp As [Shared].Properties.ObjectProperty, ByVal modelProp As [Shared].Properties.ObjectProperty)
            If (TypeOf modelProp Is Network.Data.Lon.Drf.EnumTreeNode) Then
                CType(modelProp, Network.Data.Lon.Drf.EnumTreeNode).NumericValue = CType(viewProp.Value, Double)
            Else
                modelProp.FastSetValue(viewProp.Value)
            End If
        End Sub

        ''' <summary>
        ''' Lists every DayOfWeek value in enum order, each with its integer value and its name as
        ''' text; the prop argument does not affect the result.
        ''' </summary>
        Private Function OnQueryWeekEnumMembers(ByVal prop As [Shared].Properties.ObjectProperty) As List(Of [Shared].Properties.PropertyEnumMember)
            Dim members As New List(Of [Shared].Properties.PropertyEnumMember)

            For Each value As DayOfWeek In [Enum].GetValues(GetType(DayOfWeek))
                members.Add(New [Shared].Properties.PropertyEnumMember(CInt(value), value.ToString))
            Next
            Return members
        End Function

        ''' <summary>
        ''' Same pattern for MonthOfYear: each member becomes a choice whose value is its integer
        ''' and whose text is its name.
        ''' </summary>
        Private Function OnQueryMonthEnumMembers(ByVal prop As [Shared].Properties.ObjectProperty) As List(Of [Shared].Properties.PropertyEnumMember)
            Dim members As New List(Of [Shared].Properties.PropertyEnumMember)

            For Each value As MonthOfYear In [Enum].GetValues(GetType(MonthOfYear))
                members.Add(New [Shared].Properties.PropertyEnumMember(CInt(value), value.ToString))
            Next
            Return members
        End Function

        ''' <summary>
        ''' Same pattern for WeekRankOfMonth, used by both the start week and stop week properties.
        ''' </summary>
        Private Function OnQueryWeekRankEnumMembers(ByVal prop As [Shared].Properties.ObjectProperty) As List(Of [Shared].Properties.PropertyEnumMember)
            Dim members As New List(Of [Shared].Properties.PropertyEnumMember)

            For Each value As WeekRankOfMonth In [Enum].GetValues(GetType(WeekRankOfMonth))
                members.Add(New [Shared].Properties.PropertyEnumMember(CInt(value), value.ToString))
            Next
            Return members
        End Function

        ''' <summary>
        ''' Fetches the image named "Device" from the BlockImages resource set through the shared
        ''' store and casts it to Image.
        ''' </summary>
        Protected Overrides Function GetInternalImage() As System.Drawing.Image
            Return CType([Shared].Runtime.ResourceObjectStore.GetResourceObject("Device", "BlockImages", My.Resources.BlockImages.ResourceManager), System.Drawing.Image)
        End Function
    End Class
End Namespace
