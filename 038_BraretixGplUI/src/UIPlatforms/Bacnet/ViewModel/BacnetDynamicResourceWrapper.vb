Imports Braretix.Gpl.Model.Configuration
Imports Braretix.Shared.Properties
Imports Braretix.Gpl.UI.UIPlatforms.ResourceViewers
Imports Braretix.Gpl.Model.Configuration.Common.ViewModel

Namespace UIPlatforms.Bacnet.ViewModel
    ''' <summary>
    ''' Rows hold the resource's view model; the base class gets the model object, while values are
    ''' read by name from the view model properties.
    ''' </summary>
    Public Class BacnetDynamicResourceWrapper
        Inherits DynamicResourceWrapper

#Region "Fields"
        Private m_ResourceViewModel As ComponentViewModel
#End Region

#Region "Properties"
        Public ReadOnly Property ResourceViewModel As ComponentViewModel
            Get
                Return m_ResourceViewModel
            End Get
        End Property
#End Region


#Region "Methods"

        ''' <summary>
        ''' Creates a <see cref="DynamicResourceWrapper"/> for display within a <see cref="DynamicResourceViewGrid"/>.
        ''' </summary>
        ''' <param name="resource">The <see cref="ComponentViewModel"/> of the resource that will be displayed within the row of a <see cref="DynamicResourceViewGrid"/>.</param>
        Public Sub New(ByVal resource As ComponentViewModel)
            MyBase.New(resource.ModelObject)
            m_ResourceViewModel = resource
        End Sub

        Public Overrides Function GetPropertyValue(propertyName As String, applyResourceFormat As Boolean) As Object
            ' An unknown property name gives Nothing instead of throwing. Values come back as
            ' stored, whatever applyResourceFormat says.
            If Me.m_ResourceViewModel.Properties.Contains(propertyName) Then
                Return Me.m_ResourceViewModel.Properties(propertyName).Value
            Else
                Return Nothing
            End If
        End Function
#End Region

    End Class
End Namespace
