' Defines a toolbar button that holds its own three-state check value. When shown in a menu, it
' renders through CustomPopupMenuItemUIElement, which toggles that value and calls the public
' OnToolClick. Clone copies Checked alongside the base tool settings.
Imports System.Runtime.Serialization
Imports Infragistics.Win.UltraWinToolbars
Imports Infragistics.Win

Namespace CustomTools
    <Serializable()>
    Public Class CustomStateButtonTool
        Inherits ButtonTool

        ''' <summary>
        ''' Starts as Unchecked, the zero value of CheckState.
        ''' </summary>
        Private m_Checked As CheckState

        ''' <summary>
        ''' Shadows makes the base OnToolClick callable from the menu element, which uses it to
        ''' raise the tool's click after a toggle.
        ''' </summary>
        Public Shadows Sub OnToolClick()
            MyBase.OnToolClick()
        End Sub

        Public Property Checked As CheckState
            Get
                Return Me.m_Checked
            End Get
            Set(ByVal value As CheckState)
                If Me.m_Checked <> value Then
                    Me.m_Checked = value
                End If
            End Set
        End Property

        Public Sub New(ByVal key As String)
            MyBase.New(key)

        End Sub

        Protected Sub New(ByVal info As SerializationInfo, ByVal context As StreamingContext)
            MyBase.New(info, context)

        End Sub

        Protected Overrides Function GetMenuUIElement(ByVal tool As ToolBase, ByVal parentElement As UIElement, ByVal menuItemContext As Object) As UIElement
            Return New CustomPopupMenuItemUIElement(parentElement, menuItemContext)
        End Function

        Protected Overrides Function Clone(ByVal cloneNewInstance As Boolean) As ToolBase
            Dim newTool As New CustomStateButtonTool(Me.Key)
            ' Checked is copied before InitializeFrom copies the remaining base tool settings.
            newTool.Checked = Me.Checked
            newTool.InitializeFrom(Me, cloneNewInstance)
            Return newTool
        End Function
    End Class
End Namespace
