' Holds the single LCD screen resource of a ShortStack device and its compiled configuration, a
' binary property sized from the memory map's LcdConfig entry. Those bytes are never serialized. A
' fresh ShortStackLcdScreenConfigurationManager rebuilds them from the project on setup, on cancel
' and whenever the property is written to a stream. Editable settings live in an associated
' ShortStackLcdScreenCustomizableResource at index 0, and Save, Cancel, HasChanged and Delete
' forward to each such related resource. InsertIntoProject carries that customizable resource into
' another project, dropping favorite groups the target lacks.
Imports System.ComponentModel
Imports System.IO
Imports System.Runtime.Serialization
Imports Braretix.Shared.Properties
Imports Braretix.Gpl.Model.Platforms.Common.DeviceTemplates

Namespace Configuration.ShortStack
    ''' <summary>
    ''' LcdConfig here is the same key that InternalSetupResource looks up in the device memory map
    ''' to size ConfigurationData.
    ''' </summary>
    <Serializable(), Description("Lcd Screen"), DefaultResourceMode(ResourceMode.SingleIndex Or ResourceMode.SingleResource Or ResourceMode.SharingAllowed Or ResourceMode.InactiveAllowed), Common.ResourceConfigurationInfo("LcdConfig")>
    Public Class ShortStackLcdScreenResource
        Inherits ShortStackResource
        Implements ICustomProjectResourceInsertion

#Region "Constructors"

        Public Sub New(ByVal index As Integer)
            MyBase.New(index)
        End Sub

        Protected Sub New(ByVal info As SerializationInfo, ByVal context As StreamingContext)
            MyBase.New(info, context)
        End Sub

#End Region

#Region "Properties"

        Public ReadOnly Property ConfigurationData() As BinaryProperty
            Get
                Return CType(Properties("ConfigurationData"), BinaryProperty)
            End Get
        End Property

#End Region

#Region "Initialization"

        Protected Overrides Sub InitializeProperties()
            Properties.Add(New BinaryProperty(Me, "ConfigurationData"))

            '' Since content is updated by undertsanding relationships (ex: favorites), we don't want to serialize it.
            ConfigurationData.CanBeSerialized = False

            '' Binary data must not be padded automatically
            ConfigurationData.AutoPadding = False
        End Sub

        ''' <summary>
        ''' The byte size must come from the memory map before InitChanges compiles, because
        ''' trimming compares against NumberOfBytes. The customizable association is added after
        ''' InitChanges, so that call's loop only reaches relations that already exist.
        ''' </summary>
        Protected Overrides Sub InternalSetupResource()
            MyBase.InternalSetupResource()

            Dim memoryTemplate As MemoryMapComponent = CType(CType(DevicePlatform, Platforms.ShortStack.ShortStackPlatform).DeviceTemplate.GetComponent(GetType(MemoryMapComponent)), MemoryMapComponent)

            ConfigurationData.NumberOfBytes = memoryTemplate.GetEntry("LcdConfig").ElementLength

            InitChanges()

            Dim customizableRes As ShortStackLcdScreenCustomizableResource = CType(ResourceManager.CreateInactiveResource(GetType(ShortStackLcdScreenCustomizableResource), 0), ShortStackLcdScreenCustomizableResource)
            ResourceManager.AddRelation(Me, customizableRes, ResourceRelationshipType.Association)
        End Sub

#End Region

#Region "Saving & Caching"

        ''' <summary>
        ''' Related customizable resources are saved before the base save.
        ''' </summary>
        Public Overrides Sub Save()
            For Each rel As ResourceRelationship In GetRelationsAsSource(GetType(ShortStackLcdScreenCustomizableResource))
                CType(rel.ToResource, ShortStackLcdScreenCustomizableResource).Save()
            Next
            MyBase.Save()

        End Sub

        Public Overrides Sub Cancel()

            For Each rel As ResourceRelationship In GetRelationsAsSource(GetType(ShortStackLcdScreenCustomizableResource))
                CType(rel.ToResource, ShortStackLcdScreenCustomizableResource).Cancel()
            Next

            MyBase.Cancel()
            ' InitChanges runs after the base cancel so ConfigurationData is recompiled from the
            ' restored state.
            InitChanges()
        End Sub

        ''' <summary>
        ''' Looks only at related customizable resources. If none has changed, the function reaches
        ''' its end and returns False, the Boolean default, without asking the base class.
        ''' </summary>
        Public Overrides Function HasChanged() As Boolean

            For Each rel As ResourceRelationship In GetRelationsAsSource(GetType(ShortStackLcdScreenCustomizableResource))
                If CType(rel.ToResource, ShortStackLcdScreenCustomizableResource).HasChanged Then
                    Return True
                End If
            Next

        End Function

        ''' <summary>
        ''' Recompiles ConfigurationData with trimming, then lets each related customizable resource
        ''' reset its own tracking. A compile failure is only logged in the background and keeps the
        ''' previous value, so the loop still runs.
        ''' </summary>
        Public Sub InitChanges()
            Try
                ConfigurationData.Value = GetCompiledData(True)
            Catch e As Exception
                Braretix.Shared.Runtime.ErrorManager.LogErrorBackgroundOnly(e)
            End Try

            For Each rel As ResourceRelationship In GetRelationsAsSource(GetType(ShortStackLcdScreenCustomizableResource))
                CType(rel.ToResource, ShortStackLcdScreenCustomizableResource).InitChanges()
            Next
        End Sub

#End Region

#Region "Configuration"

        Protected Overrides Sub InternalConfigureDevice(ByVal platform As Platforms.Platform)
            Dim initialAutoPadding As Boolean = ConfigurationData.AutoPadding
            'Set autoPadding to false to keep the hidden value as close as possible to the visible value.
            ConfigurationData.AutoPadding = False
            ' Finally puts the flag back even when the base call throws.
            Try
                MyBase.InternalConfigureDevice(platform)
            Finally
                'Restore the initial autopadding
                ConfigurationData.AutoPadding = initialAutoPadding
            End Try
        End Sub

        ''' <summary>
        ''' ConfigurationData is recompiled just before it is written, since it is never serialized
        ''' and must match the project at write time; other properties pass straight to the base.
        ''' </summary>
        Protected Overrides Sub WriteDataPropertyToStream(ByVal stream As MemoryStream, ByVal prop As ResourceProperty)
            If prop Is ConfigurationData Then
                ConfigurationData.Value = GetCompiledData(True)
            End If
            MyBase.WriteDataPropertyToStream(stream, prop)
        End Sub

        ''' <summary>
        ''' Compiles through a new manager on each call. With trimIfTooLarge, a result longer than
        ''' NumberOfBytes is replaced by a new 80-byte array of zeros. Without it, the full length
        ''' is returned, which ValidateConfiguration compares against NumberOfBytes.
        ''' </summary>
        Private Function GetCompiledData(ByVal trimIfTooLarge As Boolean) As Byte()
            Dim manager As New ShortStack.ShortStackLcdScreenConfigurationManager(Project, DevicePlatform)

            Dim retVal() As Byte = manager.GetCompiledData()

            If trimIfTooLarge Then
                If retVal.Length > ConfigurationData.NumberOfBytes Then retVal = CType(Array.CreateInstance(GetType(Byte), 80), Byte())
            End If

            Return retVal
        End Function

        ''' <summary>
        ''' Related customizable resources are deleted before the screen itself.
        ''' </summary>
        Public Overrides Sub Delete()
            Dim relCustom As List(Of ResourceRelationship) = GetRelationsAsSource(GetType(ShortStackLcdScreenCustomizableResource))
            For Each rel As ResourceRelationship In relCustom
                rel.ToResource.Delete()
            Next
            MyBase.Delete()
        End Sub


#End Region

#Region "Compiler"

        Public Overrides Sub ValidateConfiguration(ByVal platform As Platforms.Platform)
            MyBase.ValidateConfiguration(platform)

            '' Only check if the screen is used
            If Me.ResourceUsers.Count > 0 Then
                '' Case 1 : Resource used elsewhere we need a warning
                If GetCompiledData(False).Length > ConfigurationData.NumberOfBytes Then
                    ' The oversize is reported through the exception at Warning severity.
                    Throw New InvalidConfigurationException("The Lcd Screen configuration exceeds the maximum allowed size.", Nothing, Braretix.Gpl.Model.Compilation.ErrorSeverity.Warning)
                End If
            End If

        End Sub

#End Region

#Region "ICustomProjectResourceInsertion Implementation"

        ''' <summary>
        ''' Runs on the source resource. It first prunes, from its own customizable resource,
        ''' favorite groups whose names the target project prj lacks. It then makes sure both
        ''' resources exist in prj and are associated.
        ''' </summary>
        Private Function InsertIntoProject(ByVal placeHolderInsertHelper As Braretix.Gpl.Model.CodeLibrary.CodeSnippetPlaceHolderInsertHelper, ByVal prj As Project, ByVal preferredIndex As Integer, ByVal overrideConfiguration As Boolean) As CustomProjectResourceInsertionResult Implements ICustomProjectResourceInsertion.InsertIntoProject
            '' Check a customizable resource vs the current resource in the Project
            Dim customResource As ShortStackLcdScreenCustomizableResource = CType(ResourceManager.GetResourceInfo(GetType(ShortStackLcdScreenCustomizableResource), 0), ShortStackLcdScreenCustomizableResource)

            '' clear old unused groups
            '' Build a list of the missing groups
            Dim missingGroups As New List(Of Configuration.Common.LcdScreenFavoriteGroupInfo)


            For Each group As Configuration.Common.LcdScreenFavoriteGroupInfo In customResource.ConfigHolder.FavoriteGroups
                If prj.ResourceManager.Favorites.Groups(group.GroupName) Is Nothing Then
                    missingGroups.Add(group)
                End If
            Next

            '' Delete the missing groups
            For Each group As Configuration.Common.LcdScreenFavoriteGroupInfo In missingGroups
                ' Groups are gathered first and removed here so the collection is not changed
                ' during the For Each above.
                customResource.ConfigHolder.FavoriteGroups.Remove(group)
            Next
            '' Remove unused groups end

            Dim customizableResNotPresent As Boolean = prj.ResourceManager.GetResourceInfo(GetType(ShortStackLcdScreenCustomizableResource), 0) Is Nothing
            ' Presence is recorded before these calls so the copy below can tell a customizable
            ' resource the target lacked from one it already had.
            Dim customRes As ShortStackLcdScreenCustomizableResource = CType(prj.ResourceManager.CreateInactiveResource(GetType(ShortStackLcdScreenCustomizableResource), 0), ShortStackLcdScreenCustomizableResource)
            Dim prominentRes As ShortStackLcdScreenResource = CType(prj.ResourceManager.CreateInactiveResource(GetType(ShortStackLcdScreenResource), 0), ShortStackLcdScreenResource)

            Dim shouldBeUnhidden As Boolean = False

            If customRes IsNot Nothing Then
                ' The target's settings are replaced only when overriding or when it had none. Its
                ' incoming bindings are disposed, then the source copies itself in, and only then
                ' is the result flagged to be unhidden.
                If overrideConfiguration OrElse customizableResNotPresent Then
                    ObjectPropertyBindingHelper.DisposeContainerIncommingBindings(customRes, True)
                    customResource.CopyTo(customRes)
                    shouldBeUnhidden = True
                End If
            End If

            ' The association is added in every case, even when nothing was copied.
            prj.ResourceManager.AddRelation(prominentRes, customRes, ResourceRelationshipType.Association)

            Return New CustomProjectResourceInsertionResult(prominentRes, shouldBeUnhidden)
        End Function

#End Region

    End Class
End Namespace
