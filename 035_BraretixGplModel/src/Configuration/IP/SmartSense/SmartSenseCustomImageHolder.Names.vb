Imports System.ComponentModel
Imports Braretix.Shared.Properties

Namespace Configuration.IP.SmartSense

    ''' <summary>
    ''' The index and management properties under the names they are registered with (CustomImageIndex,
    ''' CustomImageManagementEnabled), which the configurations use; property attributes are read from these members.
    ''' </summary>
    Partial Public Class SmartSenseCustomImageHolder

        <Category("Custom image")>
        <DisplayName("Custom image")>
        <DefaultValue(UnspecifiedCustomImageIndex)>
        <CustomEnumProvider(CustomImageQueryEnumerationMethod, False, False)>
        <BindableProperty(False)>
        Public ReadOnly Property CustomImageIndex As GenericProperty(Of Integer)
            Get
                Return Me.ReferenceIndexProperty
            End Get
        End Property

        <Browsable(False)>
        <DefaultValue(True)>
        <Cancellable(False)>
        Public ReadOnly Property CustomImageManagementEnabled As GenericProperty(Of Boolean)
            Get
                Return Me.ReferenceManagementEnabledProperty
            End Get
        End Property

    End Class

End Namespace
