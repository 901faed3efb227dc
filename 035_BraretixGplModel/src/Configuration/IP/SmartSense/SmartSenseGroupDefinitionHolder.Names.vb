Imports System.ComponentModel
Imports Braretix.Shared.Properties

Namespace Configuration.IP.SmartSense

    ''' <summary>
    ''' The index and management properties under the names they are registered with (GroupDefinitionIndex,
    ''' GroupDefinitionManagementEnabled), which the configurations use; property attributes are read from these members.
    ''' </summary>
    Partial Public Class SmartSenseGroupDefinitionHolder

        <Category("Value")>
        <DisplayName("Group Definition")>
        <DefaultValue(SmartSenseGroupDefinitionHolder.UnspecifiedGroupDefinitionIndex)>
        <CustomEnumProvider(SmartSenseGroupDefinitionHolder.GroupDefinitionQueryEnumerationMethod, False, False)>
        <BindableProperty(False)>
        Public ReadOnly Property GroupDefinitionIndex As GenericProperty(Of Integer)
            Get
                Return Me.ReferenceIndexProperty
            End Get
        End Property

        <Browsable(False)>
        <DefaultValue(True)>
        <Cancellable(False)>
        Public ReadOnly Property GroupDefinitionManagementEnabled As GenericProperty(Of Boolean)
            Get
                Return Me.ReferenceManagementEnabledProperty
            End Get
        End Property

    End Class

End Namespace
