' Adapts the shared LCD screen configuration compiler to the ShortStack platform. It supplies the
' list of resource types the screen can show, the per-resource display flags, the page id for each
' type, and how SmartVue favorites and string pages are encoded. The base manager calls these
' overridable hooks. AddResourceStringPage depends on GetResourcePageId for each page's id and on
' the platform maximum for calendars. SmartVue inputs use one shared numbering in the favorites
' stream and the string pages: module index times the number of SmartVueInputType values, plus the
' input type. The string pages add one to that.
Imports System.IO
Imports Braretix.Gpl.Model.Platforms.ShortStack
Imports Braretix.Gpl.Model.Configuration.Common
Imports Braretix.Shared.Tools

Namespace Configuration.ShortStack
    Public Class ShortStackLcdScreenConfigurationManager
        Inherits LcdScreenConfigurationManager

#Region "Constructors"
        ''' <summary>
        ''' Passes both arguments to the base manager; the Project and Platform it keeps are the
        ''' ones later read by AddResourceStringPage and CompileFavoriteDefinition.
        ''' </summary>
        Public Sub New(ByVal project As Project, ByVal platform As Platforms.Platform)
            MyBase.New(project, platform)
        End Sub
#End Region

#Region "Classes that need to be implemented per product"

        ''' <summary>
        ''' Writes one favorite entry into the favorites stream. A SmartVue favorite takes three
        ''' bytes: its favorite type as one byte, then a two-byte signed offset in the platform's
        ''' default endianness. Every other favorite is encoded by the base class.
        ''' </summary>
        Protected Overrides Sub CompileFavoriteDefinition(ByVal favorite As Favorite, ByVal favoritesStream As Stream)
            If TypeOf favorite Is SmartVueFavorite Then
                ' Each module owns a block of offsets as wide as the SmartVueInputType enum, and
                ' the favorite's input type picks a slot inside it. With N input types, module
                ' index 2 and type value 1 give 2*N+1. Unlike the string page ids built below,
                ' there is no +1 here.
                Dim dmModuleObjectOffset As Integer = favorite.Resource.Value.Index * [Enum].GetValues(GetType(SmartVueInputType)).Length + CType(CType(favorite, SmartVueFavorite).ModuleObjectType.Value, Integer)
                favoritesStream.WriteByte(CByte(GetFavoriteType(favorite)))
                ' The conversion to Short is checked, so an offset above 32767 raises an
                ' OverflowException instead of wrapping.
                favoritesStream.Write(BinaryConverter.GetBytes(CType(dmModuleObjectOffset, Short), Platform.DefaultEndianness), 0, 2)
            Else
                MyBase.CompileFavoriteDefinition(favorite, favoritesStream)
            End If
        End Sub

        ''' <summary>
        ''' Extends the base list of per-type info writers with the ShortStack resource types. Only
        ''' the calendar writer gets the extra True argument, matching the calendar string page,
        ''' which is the only one built with inactive resources included.
        ''' </summary>
        Protected Overrides Function CreateResourceInformationWriters() As System.Collections.Generic.List(Of LcdResourceTypeInfoWriter)
            Dim infoWriters As List(Of LcdResourceTypeInfoWriter) = MyBase.CreateResourceInformationWriters()
            infoWriters.Add(New LcdResourceTypeInfoWriter(Me, GetType(ShortStackHardwareInputResource)))
            infoWriters.Add(New LcdResourceTypeInfoWriter(Me, GetType(ShortStackHardwareOutputResource)))

            infoWriters.Add(New LcdResourceTypeInfoWriter(Me, GetType(ShortStackWirelessInputResource)))

            infoWriters.Add(New LcdResourceTypeInfoWriter(Me, GetType(ShortStackNumericValueResource)))
            infoWriters.Add(New LcdResourceTypeInfoWriter(Me, GetType(ShortStackBooleanValueResource)))
            infoWriters.Add(New LcdResourceTypeInfoWriter(Me, GetType(ShortStackEnumValueResource)))
            infoWriters.Add(New LcdResourceTypeInfoWriter(Me, GetType(ShortStackNumericConstantResource)))
            infoWriters.Add(New LcdResourceTypeInfoWriter(Me, GetType(ShortStackBooleanConstantResource)))

            infoWriters.Add(New LcdResourceTypeInfoWriter(Me, GetType(ShortStackEnumConstantResource)))

            infoWriters.Add(New LcdResourceTypeInfoWriter(Me, GetType(ShortStackPidResource)))

            infoWriters.Add(New LcdResourceTypeInfoWriter(Me, GetType(ShortStackNetworkVariableInputResource)))
            infoWriters.Add(New LcdResourceTypeInfoWriter(Me, GetType(ShortStackNetworkVariableOutputResource)))

            infoWriters.Add(New LcdResourceTypeInfoWriter(Me, GetType(ShortStackScheduleResource)))
            infoWriters.Add(New LcdResourceTypeInfoWriter(Me, GetType(ShortStackCalendarResource), True))

            infoWriters.Add(New LcdResourceTypeInfoWriter(Me, GetType(ShortStackSmartVueModuleResource)))

            infoWriters.Add(New LcdResourceTypeInfoWriter(Me, GetType(ShortStackSetpointConstantResource)))

            Return infoWriters
        End Function

        ''' <summary>
        ''' Builds the info writer for one resource and narrows what it offers: numeric resources
        ''' lose enumeration, state and boolean resources lose units, and hardware points decide by
        ''' their signal kind. Select Case True takes the first matching branch; a type or signal
        ''' value not listed keeps the writer's defaults.
        ''' </summary>
        Public Overrides Function CreateInformationWriterForResource(ByVal res As ResourceUsageInfo) As LcdResourceInfoWriter
            Dim infoWriter As LcdResourceInfoWriter = New LcdResourceInfoWriter(Me, res)

            Select Case True
                Case TypeOf res Is ShortStackNumericValueResource, TypeOf res Is ShortStackNumericConstantResource
                    '' Numeric Values ''
                    infoWriter.AllowEnumeration = False
                Case TypeOf res Is ShortStackEnumValueResource, TypeOf res Is ShortStackEnumConstantResource, TypeOf res Is ShortStackBooleanValueResource, TypeOf res Is ShortStackBooleanConstantResource
                    '' Enumerations (States) and Boolean  ''
                    infoWriter.AllowUnits = False
                Case TypeOf res Is ShortStackHardwareInputResource
                    '' Hardware Input ''
                    Select Case CType(res, ShortStackHardwareInputResource).SignalInterpretation.Value
                        ' Digital and multi-level inputs drop units; the linear, table,
                        ' thermistor, offset and pulse interpretations below drop enumeration
                        ' instead.
                        Case InputSignalInterpretation.Digital, InputSignalInterpretation.MultiLevel
                            infoWriter.AllowUnits = False
                        Case InputSignalInterpretation.Linear, InputSignalInterpretation.TransTable, InputSignalInterpretation.Thermistor, InputSignalInterpretation.SetpointOffset, InputSignalInterpretation.Pulse
                            infoWriter.AllowEnumeration = False
                    End Select
                Case TypeOf res Is ShortStackHardwareOutputResource
                    '' Hardware Output ''
                    Select Case CType(res, ShortStackHardwareOutputResource).SignalType.Value
                        Case OutputSignalType.PulseWidthModulation, OutputSignalType.Analog0To10Volts, OutputSignalType.Analog0To20Milliamps
                            infoWriter.AllowEnumeration = False
                        Case OutputSignalType.Digital, OutputSignalType.Floating, OutputSignalType.Pulse
                            infoWriter.AllowUnits = False
                    End Select
                Case TypeOf res Is ShortStackCalendarResource
                    ' Calendars are the only resources given custom data, and the value 1 is
                    ' passed to the writer as is.
                    infoWriter.CustomResourceData = 1
            End Select

            Return infoWriter
        End Function

        ''' <summary>
        ''' Maps a resource type to the page id that AddResourceStringPage casts to LcdStringPageId.
        ''' Matching is by exact Type identity, so a subclass of a listed type does not match. A
        ''' type not listed falls off the end and returns 0, the Integer default.
        ''' </summary>
        Public Overrides Function GetResourcePageId(ByVal resourceType As Type) As Integer
            Select Case True
                Case resourceType Is GetType(ShortStackNumericValueResource)
                    Return 37
                Case resourceType Is GetType(ShortStackBooleanValueResource)
                    Return 38
                Case resourceType Is GetType(ShortStackEnumValueResource)
                    Return 39
                Case resourceType Is GetType(ShortStackNumericConstantResource)
                    Return 40
                Case resourceType Is GetType(ShortStackBooleanConstantResource)
                    Return 41
                Case resourceType Is GetType(ShortStackEnumConstantResource)
                    Return 42

                Case resourceType Is GetType(ShortStackHardwareInputResource)
                    Return 32
                Case resourceType Is GetType(ShortStackHardwareOutputResource)
                    Return 33
                Case resourceType Is GetType(ShortStackSmartVueModuleResource)
                    Return 34
                Case resourceType Is GetType(ShortStackWirelessInputResource)
                    Return 35

                Case resourceType Is GetType(ShortStackScheduleResource)
                    Return 43
                Case resourceType Is GetType(ShortStackCalendarResource)
                    Return 44
                Case resourceType Is GetType(ShortStackPidResource)
                    Return 45

                Case resourceType Is GetType(ShortStackNetworkVariableInputResource)
                    Return 47
                Case resourceType Is GetType(ShortStackNetworkVariableOutputResource)
                    Return 48


                Case resourceType Is GetType(ShortStackSetpointConstantResource)
                    Return 77
            End Select
        End Function
#End Region

        ''' <summary>
        ''' Returns the config holder of the customizable resource obtained through
        ''' CreateInactiveResource at index 0, the same slot ShortStackLcdScreenResource associates
        ''' with itself during setup.
        ''' </summary>
        Public Overrides Function GetCustomizableConfigHolder() As LcdScreenCustomizableConfigHolder
            Dim customizableRes As ShortStackLcdScreenCustomizableResource = CType(Project.ResourceManager.CreateInactiveResource(GetType(ShortStackLcdScreenCustomizableResource), 0), ShortStackLcdScreenCustomizableResource)
            Return customizableRes.ConfigHolder
        End Function

#Region "String Pages"

        ''' <summary>
        ''' Starts from the base pages and appends one page per ShortStack resource type, in this
        ''' order. A type with no resources adds no page. Only calendars pass True, so every
        ''' calendar slot appears on its page whether or not it is in use.
        ''' </summary>
        Protected Overrides Function CreateStringPages() As List(Of StringPage)
            Dim pages As List(Of StringPage) = MyBase.CreateStringPages()
            AddResourceStringPage(GetType(ShortStackHardwareInputResource), pages)
            AddResourceStringPage(GetType(ShortStackHardwareOutputResource), pages)
            AddResourceStringPage(GetType(ShortStackWirelessInputResource), pages)
            AddResourceStringPage(GetType(ShortStackSmartVueModuleResource), pages)
            AddResourceStringPage(GetType(ShortStackNumericValueResource), pages)
            AddResourceStringPage(GetType(ShortStackBooleanValueResource), pages)
            AddResourceStringPage(GetType(ShortStackEnumValueResource), pages)
            AddResourceStringPage(GetType(ShortStackNumericConstantResource), pages)
            AddResourceStringPage(GetType(ShortStackBooleanConstantResource), pages)
            AddResourceStringPage(GetType(ShortStackEnumConstantResource), pages)
            AddResourceStringPage(GetType(ShortStackPidResource), pages)
            AddResourceStringPage(GetType(ShortStackNetworkVariableInputResource), pages)
            AddResourceStringPage(GetType(ShortStackNetworkVariableOutputResource), pages)

            AddResourceStringPage(GetType(ShortStackScheduleResource), pages)
            AddResourceStringPage(GetType(ShortStackCalendarResource), pages, True)

            Return pages
        End Function


        ''' <summary>
        ''' Overload for the usual case, which leaves inactive resources out.
        ''' </summary>
        Private Sub AddResourceStringPage(ByVal resourceType As Type, ByVal pages As List(Of StringPage))
            AddResourceStringPage(resourceType, pages, False)
        End Sub

        ''' <summary>
        ''' Adds one EnumStringPage for a resource type, with the id given by GetResourcePageId. It
        ''' holds one member per resource, or one per supported input for SmartVue modules.
        ''' </summary>
        Private Sub AddResourceStringPage(ByVal resourceType As Type, ByVal pages As List(Of StringPage), ByVal includeInactiveResources As Boolean)
            If includeInactiveResources Then
                ' An inactive resource is created for each index from 0 to the platform maximum
                ' minus one, so that GetResources with inactive included returns every slot. A
                ' maximum of 0 skips the loop.
                For t As Integer = 0 To MyBase.Platform.GetMaximumNumberOfResource(resourceType) - 1
                    Me.Project.ResourceManager.CreateInactiveResource(resourceType, t)
                Next
            End If
            Dim resources As List(Of ResourceUsageInfo) = Me.Project.ResourceManager.GetResources(resourceType, includeInactiveResources)

            ' An empty result adds no page at all rather than an empty page.
            If resources.Count <> 0 Then
                Dim resPage As New EnumStringPage(Me, CType(GetResourcePageId(resourceType), LcdStringPageId))

                For Each info As ResourceUsageInfo In resources
                    If TypeOf info Is ShortStackSmartVueModuleResource Then
                        ' Same block layout as CompileFavoriteDefinition, shifted by one so ids
                        ' are 1-based like the Index + 1 ids of other resources. With N input
                        ' types, module 1's Humidity id is N + 1 + Humidity's value.
                        Dim baseOffset As Integer = info.Index * [Enum].GetValues(GetType(SmartVueInputType)).Length + 1
                        Dim moduleInfo As ShortStackSmartVueModuleResource = DirectCast(info, ShortStackSmartVueModuleResource)
                        ' Only inputs the module supports get a member, so a module's block can
                        ' have unused ids.
                        If moduleInfo.SupportsInputType(SmartVueInputType.SpaceTemp) Then
                            resPage.AddMember(moduleInfo.SpaceTempInputName.Value, baseOffset + CType(SmartVueInputType.SpaceTemp, Integer))
                        End If

                        If moduleInfo.SupportsInputType(SmartVueInputType.Humidity) Then
                            resPage.AddMember(moduleInfo.HumidityInputName.Value, baseOffset + CType(SmartVueInputType.Humidity, Integer))
                        End If

                        If moduleInfo.SupportsInputType(SmartVueInputType.CO2) Then
                            resPage.AddMember(moduleInfo.CO2InputName.Value, baseOffset + CType(SmartVueInputType.CO2, Integer))
                        End If

                        If moduleInfo.SupportsInputType(SmartVueInputType.Motion) Then
                            resPage.AddMember(moduleInfo.MotionInputName.Value, baseOffset + CType(SmartVueInputType.Motion, Integer))
                        End If
                    Else
                        resPage.AddMember(info.Name, info.Index + 1)
                    End If
                Next

                pages.Add(resPage)
            End If
        End Sub

#End Region

        ''' <summary>
        ''' Returns a new one-element array of filter strings on each call.
        ''' </summary>
        Public Overrides Function LanguageFilters() As String()
            Return New String() {"lon"}
        End Function
    End Class
End Namespace
