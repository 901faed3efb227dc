' Lets the user edit a ShortStack constant's initial value. On load, the resource's value is
' copied into a bindable property, and an editor built from the resource format is bound to it. On
' send, the edited value is widened to Double, written into the resource's InitialValue, and then
' sent by the base class.
Imports Braretix.Gpl.Model
Imports Braretix.Shared.Properties
Imports Braretix.Network.Data
Imports Braretix.Gpl.Model.Configuration.ShortStack
Imports Braretix.Gpl.Model.Configuration

Namespace UIPlatforms.ShortStack
Public Class NumericConstantConfiguration

    ''' <summary>
    ''' Shared between the bound editor and SendConfigurationToDevice.
    ''' </summary>
    Dim m_NumericValue As New Braretix.Shared.Properties.GenericProperty(Of Single)(Me, "NumericValue")

#Region "Events handlers"

    Private Sub NumericConstantConfiguration_Load(sender As Object, e As EventArgs) Handles Me.Load
        Dim cStObjectConstantResource As ShortStackObjectConstantResource

        HelpProvider1.HelpNamespace = GplApplication.GetHelpFileNamePath

        cStObjectConstantResource = Resource

        ' Load general info values
        m_NumericValue.Value = cStObjectConstantResource.Value.Value

        Dim lNumericEditor As Braretix.Network.Win.PropertyEditor = Nothing
        lNumericEditor = EditorGenerator.GenerateEditorFromFormat(Application.ProjectManager.Project, _
                                                                    Resource.ResourceFormat, Single.MinValue, Single.MaxValue)
        ' With no editor for the format, nothing is shown and the loaded value is sent back
        ' unchanged.
        If lNumericEditor IsNot Nothing Then
            lNumericEditor.PropertyName = "Initial Value:"
            lNumericEditor.ObjectToBind = m_NumericValue
            lNumericEditor.InheritObject = False

            ObjectFlowLayoutPanel1.Controls.Add(lNumericEditor)
            lNumericEditor.BringToFront()
            lNumericEditor.Select()
        End If
    End Sub

    Protected Overrides Sub SendConfigurationToDevice()
        DirectCast(Resource, Model.Configuration.ShortStack.ShortStackNumericConstantResource).InitialValue.Value = CType(m_NumericValue.Value, Double)

        MyBase.SendConfigurationToDevice()
    End Sub

#End Region

End Class
End Namespace
