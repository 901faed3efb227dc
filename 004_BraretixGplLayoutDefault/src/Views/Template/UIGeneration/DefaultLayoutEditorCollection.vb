Imports Braretix.Gpl.Layout.Default.Views.Template.Editors
Imports Braretix.Shared.Properties

Namespace Views.Template.UIGeneration


    ''' <summary>
    ''' Collection of DefaultLayoutEditorCollectionElement containers; it adds nothing to the base
    ''' class.
    ''' </summary>
    Public Class DefaultLayoutEditorCollection
        Inherits ObjectPropertyContainerCollection(Of DefaultLayoutEditorCollectionElement)

        ''' <summary>
        ''' The template whose editors the collection's elements hold.
        ''' </summary>
        Public Property LayoutTemplate As DefaultLayoutTemplate


        Public Sub New()
            MyBase.New()
        End Sub
    End Class


End Namespace
