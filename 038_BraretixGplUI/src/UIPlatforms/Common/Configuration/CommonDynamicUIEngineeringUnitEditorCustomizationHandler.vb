Imports Braretix.Network.Win
Imports Braretix.Network.Win.ObjectTree
Imports Braretix.Shared.Properties

Namespace UIPlatforms.Common.Configuration

    ''' <summary>
    ''' Customization handler that will restrict the maximum unit id on unit properties
    ''' </summary>
    Public Class CommonDynamicUIEngineeringUnitEditorCustomizationHandler
        Inherits DynamicUICustomizationHandler

        Public Overrides ReadOnly Property CustomizesPropertyEditors As Boolean
            Get
                Return True
            End Get
        End Property

        Public Sub New(dynamicUIControl As PropertyContainerDynamicUI)
            MyBase.New(dynamicUIControl)
        End Sub

        ''' <summary>
        ''' Every UnitPropertyEditor matches, whatever property it edits, so the cap below applies
        ''' to all unit editors shown by this control.
        ''' </summary>
        Public Overrides Function CanCustomizePropertyEditor(prop As ObjectProperty, editor As PropertyEditor) As Boolean
            Return TypeOf editor Is UnitPropertyEditor
        End Function

        Public Overrides Sub CustomizePropertyEditor(prop As ObjectProperty, editor As PropertyEditor)
            'By convention, all property that are managed by the JACE use a maximum unit value of 500
            'It is allowed by the the property container (2000) but not it not allowed by the JACE.
            'This avoid the user getting an error when selecting wrong values and setting the property value.
            CType(editor, UnitPropertyEditor).MaximumUnitIdValue = 500
        End Sub
    End Class
End Namespace
