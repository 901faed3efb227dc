Imports System.ComponentModel
Imports Braretix.Shared.Properties

Namespace Configuration.IP.SmartSense

    ''' <summary>
    ''' The index and management properties under the names they are registered with (ValueIndex,
    ''' ValueManagementEnabled), which the configurations use; property attributes are read from these members.
    ''' </summary>
    Partial Public Class SmartSenseValueHolder

        <Category("Value")>
        <DisplayName("Value")>
        <DefaultValue(SmartSenseValueHolder.UnspecifiedValueIndex)>
        <BindableProperty(False)>
        <CustomEnumProviderAttribute(ValueQueryEnumerationMethod, False, False)>
        Public ReadOnly Property ValueIndex As GenericProperty(Of Integer)
            Get
                Return Me.ReferenceIndexProperty
            End Get
        End Property

        <Browsable(False)>
        <DefaultValue(True)>
        <Cancellable(False)>
        Public ReadOnly Property ValueManagementEnabled As GenericProperty(Of Boolean)
            Get
                Return Me.ReferenceManagementEnabledProperty
            End Get
        End Property

    End Class

End Namespace
