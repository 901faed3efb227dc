' Supplies the JSON attributes of an IP2BacnetHardwareInputResource: for each property, whether it
' is visible in JSON, the name it is written under and, for the option flags, the "options" path
' that nests them. One set of attributes applies in every context. A second set depends on the
' provider context given at construction. The HardwareIO context exposes the hardware signal
' settings and hides the BACnet COV, broadcast and alarm settings, and the Bacnet context does the
' reverse. The BACnet JSON reader and writer name this provider with BacnetContext in their class
' attribute, so their property filters work on the visibility and names chosen here.
Option Explicit On
Option Infer Off
Option Strict On

Imports Braretix.Network.Data
Imports Braretix.Shared.Properties
Imports Braretix.Gpl.Model.Configuration.IP
Imports Braretix.Gpl.Model.Configuration.IP.Synchronization

Namespace Configuration.IP2.Synchronization
    Public Class IP2HardwareInputResourceJsonAttributeProvider
        Inherits IP2ObjectResourceJsonAttributeProvider

#Region " Constructors "
        ''' <summary>
        ''' The default constructor uses an empty context, which matches neither case in
        ''' GetPropertiesAttributes, so only the context-independent attributes are added.
        ''' </summary>
        Public Sub New()
            Me.New(String.Empty)
        End Sub

        Public Sub New(providerContext As String)
            _ProviderContext = providerContext
        End Sub
#End Region

        ''' <summary>
        ''' Context keys compared in GetPropertiesAttributes; BacnetContext is also used as an
        ''' attribute argument by the BACnet reader and writer, so renaming a value changes which
        ''' branch those classes get.
        ''' </summary>
        Public Const HardwareIOContext As String = "HardwareIO"
        Public Const BacnetContext As String = "Bacnet"

        ''' <summary>
        ''' Accepts the hardware input resource type and any type derived from it.
        ''' </summary>
        Public Overrides Function CanProvide(objectType As Type) As Boolean
            Return GetType(IP2BacnetHardwareInputResource).IsAssignableFrom(objectType)
        End Function

        ''' <summary>
        ''' Set only by the constructors and never changed afterwards, so one provider instance
        ''' always applies the same context branch.
        ''' </summary>
        Private _ProviderContext As String
        Public ReadOnly Property ProviderContext As String
            Get
                Return _ProviderContext
            End Get
        End Property

        ''' <summary>
        ''' Base attributes are added first, and the attributes below are added to the same
        ''' dictionary for the same properties. Several properties receive more than one attribute:
        ''' a name here and a visibility in the context branch, for example.
        ''' </summary>
        Public Overrides Sub GetPropertiesAttributes(container As IObjectPropertyContainer, propertyAttributes As DynamicAttributesDictionary(Of ObjectProperty))
            MyBase.GetPropertiesAttributes(container, propertyAttributes)

            ' A container of any other type gets only the base attributes.
            Dim resource As IP2BacnetHardwareInputResource = TryCast(container, IP2BacnetHardwareInputResource)
            If resource IsNot Nothing Then
                ' Fast-pulse and the reportable type, format, trend-log and alarm images are
                ' hidden in every context; object name and unit are shown in every context.
                propertyAttributes.AddAttribute(resource.FastPulseActive, New JsonVisibleAttribute(False))
                propertyAttributes.AddAttribute(resource.ReportableType, New JsonVisibleAttribute(False))
                propertyAttributes.AddAttribute(resource.ReportableFormat, New JsonVisibleAttribute(False))
                propertyAttributes.AddAttribute(resource.ReportableTrendLogImage, New JsonVisibleAttribute(False))
                propertyAttributes.AddAttribute(resource.ReportableAlarmImage, New JsonVisibleAttribute(False))
                propertyAttributes.AddAttribute(resource.ObjectName, New JsonVisibleAttribute(True))
                propertyAttributes.AddAttribute(resource.ObjectUnit, New JsonVisibleAttribute(True))

                ' Set the json-property name for each properties

                propertyAttributes.AddAttribute(resource.PersistBinaryStats, New JsonPropertyNameAttribute("persist-binary-stats"))
                ' These names apply in both contexts, although the context branch decides which of
                ' these properties are visible.
                propertyAttributes.AddAttribute(resource.SignalInterpretation, New JsonPropertyNameAttribute("signal-interpretation"))
                propertyAttributes.AddAttribute(resource.SignalType, New JsonPropertyNameAttribute("signal-type"))
                propertyAttributes.AddAttribute(resource.ThermistorType, New JsonPropertyNameAttribute("thermistor-type"))
                propertyAttributes.AddAttribute(resource.ReverseAction, New JsonPropertyNameAttribute("reverse-action"))
                propertyAttributes.AddAttribute(resource.UseFilter, New JsonPropertyNameAttribute("use-filter"))
                propertyAttributes.AddAttribute(resource.UseOverride, New JsonPropertyNameAttribute("use-override"))
                propertyAttributes.AddAttribute(resource.CheckOutOfRange, New JsonPropertyNameAttribute("check-out-of-range"))
                propertyAttributes.AddAttribute(resource.CheckSignalFault, New JsonPropertyNameAttribute("check-signal-fault"))
                propertyAttributes.AddAttribute(resource.UseBezierInterpolation, New JsonPropertyNameAttribute("smooth-curve"))
                propertyAttributes.AddAttribute(resource.SignalOffset, New JsonPropertyNameAttribute("signal-offset"))
                propertyAttributes.AddAttribute(resource.SignalLowLimit, New JsonPropertyNameAttribute("signal-low-limit"))
                propertyAttributes.AddAttribute(resource.SignalHighLimit, New JsonPropertyNameAttribute("signal-high-limit"))
                propertyAttributes.AddAttribute(resource.Offset, New JsonPropertyNameAttribute("offset"))
                propertyAttributes.AddAttribute(resource.Default, New JsonPropertyNameAttribute("default-value"))
                propertyAttributes.AddAttribute(resource.LookupTable, New JsonPropertyNameAttribute("lookup-table"))

                ' CovPeriod is written under the name cov-max-send-time, paired with
                ' cov-min-send-time for CovMinSendTime.
                propertyAttributes.AddAttribute(resource.BroadcastMode, New JsonPropertyNameAttribute("broadcast-mode"))
                propertyAttributes.AddAttribute(resource.CovMinSendTime, New JsonPropertyNameAttribute("cov-min-send-time"))
                propertyAttributes.AddAttribute(resource.CovPeriod, New JsonPropertyNameAttribute("cov-max-send-time"))
                propertyAttributes.AddAttribute(resource.CovIncrement, New JsonPropertyNameAttribute("cov-increment"))

                ' Object unit appears under the name "units"; the BACnet writer emits it only for
                ' analog inputs.
                propertyAttributes.AddAttribute(resource.ObjectUnit, New JsonPropertyNameAttribute("units"))
                propertyAttributes.AddAttribute(resource.AlarmProperty, New JsonPropertyNameAttribute("alarm"))

                ' The six option flags share the "options" path, so in JSON they sit together
                ' under that element instead of at the root.
                propertyAttributes.AddAttribute(resource.ReverseAction, New JsonPropertyPathAttribute("options"))
                propertyAttributes.AddAttribute(resource.UseFilter, New JsonPropertyPathAttribute("options"))
                propertyAttributes.AddAttribute(resource.UseOverride, New JsonPropertyPathAttribute("options"))
                propertyAttributes.AddAttribute(resource.CheckOutOfRange, New JsonPropertyPathAttribute("options"))
                propertyAttributes.AddAttribute(resource.CheckSignalFault, New JsonPropertyPathAttribute("options"))
                propertyAttributes.AddAttribute(resource.UseBezierInterpolation, New JsonPropertyPathAttribute("options"))

                ' A context string that matches neither constant skips both branches without
                ' error.
                Select Case ProviderContext
                    Case HardwareIOContext
                        GetHardwareIOPropertiesAttributes(resource, propertyAttributes)
                    Case BacnetContext
                        GetBacnetPropertiesAttributes(resource, propertyAttributes)
                End Select
            End If
        End Sub

        ''' <summary>
        ''' HardwareIO view: persist-binary-stats is hidden, the signal, thermistor, option, offset,
        ''' limit, minimum, maximum, default and lookup-table settings are shown, and broadcast, COV
        ''' and alarm settings are hidden. Object name, minimum and maximum get plain names here:
        ''' name, minimum and maximum.
        ''' </summary>
        Private Sub GetHardwareIOPropertiesAttributes(resource As IP2BacnetHardwareInputResource, propertyAttributes As DynamicAttributesDictionary(Of ObjectProperty))

            propertyAttributes.AddAttribute(resource.PersistBinaryStats, New JsonVisibleAttribute(False))

            propertyAttributes.AddAttribute(resource.SignalInterpretation, New JsonVisibleAttribute(True))
            propertyAttributes.AddAttribute(resource.SignalType, New JsonVisibleAttribute(True))
            propertyAttributes.AddAttribute(resource.ThermistorType, New JsonVisibleAttribute(True))
            propertyAttributes.AddAttribute(resource.ReverseAction, New JsonVisibleAttribute(True))
            propertyAttributes.AddAttribute(resource.UseFilter, New JsonVisibleAttribute(True))
            propertyAttributes.AddAttribute(resource.UseOverride, New JsonVisibleAttribute(True))
            propertyAttributes.AddAttribute(resource.CheckOutOfRange, New JsonVisibleAttribute(True))
            propertyAttributes.AddAttribute(resource.CheckSignalFault, New JsonVisibleAttribute(True))
            propertyAttributes.AddAttribute(resource.UseBezierInterpolation, New JsonVisibleAttribute(True))
            propertyAttributes.AddAttribute(resource.SignalOffset, New JsonVisibleAttribute(True))
            propertyAttributes.AddAttribute(resource.SignalLowLimit, New JsonVisibleAttribute(True))
            propertyAttributes.AddAttribute(resource.SignalHighLimit, New JsonVisibleAttribute(True))
            propertyAttributes.AddAttribute(resource.Offset, New JsonVisibleAttribute(True))
            propertyAttributes.AddAttribute(resource.Minimum, New JsonVisibleAttribute(True))
            propertyAttributes.AddAttribute(resource.Maximum, New JsonVisibleAttribute(True))
            propertyAttributes.AddAttribute(resource.Default, New JsonVisibleAttribute(True))
            propertyAttributes.AddAttribute(resource.LookupTable, New JsonVisibleAttribute(True))

            propertyAttributes.AddAttribute(resource.BroadcastMode, New JsonVisibleAttribute(False))
            propertyAttributes.AddAttribute(resource.CovMinSendTime, New JsonVisibleAttribute(False))
            propertyAttributes.AddAttribute(resource.CovPeriod, New JsonVisibleAttribute(False))
            propertyAttributes.AddAttribute(resource.CovIncrement, New JsonVisibleAttribute(False))
            propertyAttributes.AddAttribute(resource.AlarmProperty, New JsonVisibleAttribute(False))

            propertyAttributes.AddAttribute(resource.ObjectName, New JsonPropertyNameAttribute("name"))
            propertyAttributes.AddAttribute(resource.Minimum, New JsonPropertyNameAttribute("minimum"))
            propertyAttributes.AddAttribute(resource.Maximum, New JsonPropertyNameAttribute("maximum"))

        End Sub

        ''' <summary>
        ''' BACnet view, the inverse of the HardwareIO view: persist-binary-stats, broadcast, COV
        ''' and alarm settings are shown, and all hardware signal settings are hidden. Minimum and
        ''' maximum get no visibility attribute in this method, only the names below, and the object
        ''' name keeps whatever name the base provider gives it.
        ''' </summary>
        Private Sub GetBacnetPropertiesAttributes(resource As IP2BacnetHardwareInputResource, propertyAttributes As DynamicAttributesDictionary(Of ObjectProperty))

            propertyAttributes.AddAttribute(resource.PersistBinaryStats, New JsonVisibleAttribute(True))
            propertyAttributes.AddAttribute(resource.SignalInterpretation, New JsonVisibleAttribute(False))
            propertyAttributes.AddAttribute(resource.SignalType, New JsonVisibleAttribute(False))
            propertyAttributes.AddAttribute(resource.ThermistorType, New JsonVisibleAttribute(False))
            propertyAttributes.AddAttribute(resource.ReverseAction, New JsonVisibleAttribute(False))
            propertyAttributes.AddAttribute(resource.UseFilter, New JsonVisibleAttribute(False))
            propertyAttributes.AddAttribute(resource.UseOverride, New JsonVisibleAttribute(False))
            propertyAttributes.AddAttribute(resource.CheckOutOfRange, New JsonVisibleAttribute(False))
            propertyAttributes.AddAttribute(resource.CheckSignalFault, New JsonVisibleAttribute(False))
            propertyAttributes.AddAttribute(resource.UseBezierInterpolation, New JsonVisibleAttribute(False))
            propertyAttributes.AddAttribute(resource.SignalOffset, New JsonVisibleAttribute(False))
            propertyAttributes.AddAttribute(resource.SignalLowLimit, New JsonVisibleAttribute(False))
            propertyAttributes.AddAttribute(resource.SignalHighLimit, New JsonVisibleAttribute(False))
            propertyAttributes.AddAttribute(resource.Offset, New JsonVisibleAttribute(False))
            propertyAttributes.AddAttribute(resource.Default, New JsonVisibleAttribute(False))
            propertyAttributes.AddAttribute(resource.LookupTable, New JsonVisibleAttribute(False))

            propertyAttributes.AddAttribute(resource.BroadcastMode, New JsonVisibleAttribute(True))
            propertyAttributes.AddAttribute(resource.CovMinSendTime, New JsonVisibleAttribute(True))
            propertyAttributes.AddAttribute(resource.CovPeriod, New JsonVisibleAttribute(True))
            propertyAttributes.AddAttribute(resource.CovIncrement, New JsonVisibleAttribute(True))
            propertyAttributes.AddAttribute(resource.AlarmProperty, New JsonVisibleAttribute(True))

            ' These are the JSON names the BACnet writer uses when it replaces the limits with
            ' negative or positive infinity.
            propertyAttributes.AddAttribute(resource.Minimum, New JsonPropertyNameAttribute("min-pres-value"))
            propertyAttributes.AddAttribute(resource.Maximum, New JsonPropertyNameAttribute("max-pres-value"))
        End Sub
    End Class
End Namespace
