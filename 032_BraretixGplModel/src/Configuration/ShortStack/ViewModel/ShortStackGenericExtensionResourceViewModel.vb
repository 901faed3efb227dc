' Lets the user pick a generic extension type and reports that type's name. The ExtensionId
' choices come from OnQueryExtensionIds, which lists the extensions GenericExtensionManager
' supports for the platform and the extension device names from the device template manager.
' ReportableType is a computed, hidden property that maps the current ExtensionId back to a
' display name through GetFormattedObjectType.
#Region "Imports Statements"

Imports System.ComponentModel
Imports Braretix.Gpl.Info
Imports Braretix.Gpl.Model.Configuration.Common
Imports Braretix.Gpl.Model.Platforms.Common.DeviceTemplates
Imports Braretix.Gpl.Model.Platforms.ShortStack
Imports Braretix.Gpl.Model.Shapes.Blocks.ShortStack
Imports Braretix.Shared.Properties
#End Region

Namespace Configuration.ShortStack.ViewModel

    <ResourceBlockInfo(GetType(ShortStackGenericExtension))>
    Public Class ShortStackGenericExtensionResourceViewModel
        Inherits ShortStackResourceViewModel

#Region "Public Properties"

        ''' <summary>
        ''' The default of -1 is an id that need not belong to any extension, in which case the
        ''' reported type is an empty string.
        ''' </summary>
        <Category("General")>
        <DisplayName("Extension type")>
        <CustomEnumProvider("OnQueryExtensionIds", False, True)>
        <DefaultValue(-1)>
        <AutoSaveProperty(True)>
        <ResourceDrivenUserTrigger(True, True)>
        Public ReadOnly Property ExtensionId As GenericProperty(Of Integer)
            Get
                Return Me.Properties("ExtensionId")
            End Get
        End Property

        <Browsable(False)>
        <Reportable(True, 30, "Type")>
        Public ReadOnly Property ReportableType() As CustomGenericProperty(Of String)
            Get
                Return CType(Me.Properties("ReportableType"), CustomGenericProperty(Of String))
            End Get
        End Property

#End Region

        Public Sub New(ByVal value As ShortStackGenericExtensionResource)
            MyBase.New(value)
        End Sub


        Protected Overrides Sub InitializeViewProperties()
            MyBase.InitializeViewProperties()

            Dim _extension As ShortStackGenericExtensionResource = Me.ModelResource

            Me.AddViewModelPropertyWithReference(_extension.ExtensionId,
                                                 New GenericProperty(Of Integer)(Me, "ExtensionId"))

            ' ReportableType is not bound to a model property. Its value is computed on each read
            ' by the callback passed here.
            MyBase.AddProperty(
                New CustomGenericProperty(Of String)(Me, "ReportableType", AddressOf Me.GetFormattedObjectType))

            Me.AddLonWorksProperties()

        End Sub


#Region "Property Providers"

        Private Function GetFormattedObjectType() As String
            ' Does a linear search over all known extensions and returns the first name whose id
            ' equals the selected one. It returns "" if none matches.
            For Each _extensionInfo As GenericExtensionInfo In GenericExtensionManager.GenericExtensions
                If Me.ExtensionId.Value = _extensionInfo.ExtensionId Then
                    Return _extensionInfo.Name
                End If
            Next
            Return ""
        End Function

        Private Function OnQueryExtensionIds() As List(Of PropertyEnumMember)
            Dim _result As New List(Of PropertyEnumMember)
            With _result
                ' The extension device names supported by the platform narrow which generic
                ' extensions are offered, so the list can be empty on a platform with none.
                Dim _deviceName As List(Of String) =
                    ShortStackDeviceTemplateManager.Instance.GetSupportedExtensionDeviceNames(
                        Me.ModelResource.DevicePlatform)
                For Each _extension As GenericExtensionInfo In _
                    GenericExtensionManager.GetSupportedGenericExtensions(Me.ModelResource.DevicePlatform, _deviceName)
                    .Add(New PropertyEnumMember(_extension.ExtensionId, _extension.Name))
                Next
            End With

            Return _result
        End Function

#End Region
    End Class

End Namespace
