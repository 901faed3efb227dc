' Base class for extensions to the IP UI platform. Every hook is Overridable and by default either
' does nothing or returns Nothing, so a subclass overrides only the customizations it needs. These
' cover resource tree setup and validation, summarizable resource types, limited-resource editors,
' dynamic UI handlers and multiple-selection actions. The Platform property shadows the base
' property so callers receive it typed as IPUIPlatform.
Imports Braretix.Gpl.Model.Configuration.IP

Imports Braretix.Gpl.UI
Imports Braretix.Gpl.UI.Documents
Imports Braretix.Gpl.UI.UIPlatforms

Public Class IPUIPlatformExtension
    Inherits UIPlatformExtension



#Region "Constructors"

    Public Sub New(ByVal platform As IPUIPlatform)
        MyBase.New(platform)
    End Sub

#End Region

#Region "Public properties"

    Public Overloads ReadOnly Property Platform As IPUIPlatform
        Get
            ' The constructor accepts only an IPUIPlatform, so this cast holds for the platform
            ' passed in there.
            Return DirectCast(MyBase.Platform, IPUIPlatform)
        End Get
    End Property

#End Region

#Region "Resource tree"

    ''' <summary>
    ''' The default leaves the tree unchanged; an override may adjust it using the project's state.
    ''' </summary>
    Public Overridable Sub CustomizeResourceTree(ByVal treeManager As IPResourceConfigurationManager, ByVal project As ProjectManager)
    End Sub

    Public Overridable Sub OnResourceTreeValidationBegin(ByVal treeManager As IPResourceConfigurationManager)

    End Sub

#End Region

#Region "Summarizable resources"

    ''' <summary>
    ''' Returns the summarizable resource types for the specified configuration info
    ''' Should be overridden by platform extensions to add platform specific summarizable resource types
    ''' </summary>
    ''' <param name="displayableObject">configuration info</param>
    ''' <param name="resourceTypes">The resourceTypes list to which the summarizable resource types should be added</param>
    Public Overridable Sub GetDisplayableObjectSummarizableResourceTypes(ByVal displayableObject As Network.Win.ObjectTree.IDisplayableObject, ByVal resourceTypes As List(Of Type))

    End Sub

#End Region

#Region "Data point form"

    ''' <summary>
    ''' Returning Nothing means this extension supplies no editor for the given type, so callers
    ''' must handle a Nothing result.
    ''' </summary>
    Public Overridable Function GetLimitedResourceEditor(ByVal resourceType As Type) As ILimitedResourceEditor
        Return Nothing
    End Function

#End Region

#Region "Dynamic UI form"

    Public Overridable Sub RegisterDynamicUICustomizationHandlers(ByVal dynamicUIControl As Network.Win.ObjectTree.PropertyContainerDynamicUI)

    End Sub

#End Region

#Region "Multiple selection actions"

    Public Overridable Sub AddMultipleSelectionActions(ByVal actions As Network.Win.ObjectTree.DisplayableObjectActionCollection)

    End Sub

    ''' <summary>
    ''' The default removes nothing, so every action stays available for the object.
    ''' </summary>
    Public Overridable Sub FilterOutUnapplicableMultipleSelectionActions(ByVal obj As Network.Win.ObjectTree.IDisplayableObject, ByVal actions As Network.Win.ObjectTree.DisplayableObjectActionCollection)

    End Sub
#End Region
End Class
