Imports Braretix.Shared.Properties

''' <summary>
''' The panel the dynamic UI builds for a named property group: its title label and the editors of
''' the group's properties.
''' </summary>
Public Class LabeledPropertyGroupPanel
    Inherits Panel

    Private ReadOnly m_Group As PropertyGroup

    Public Sub New(group As PropertyGroup)
        m_Group = group
    End Sub

    Public ReadOnly Property Group As PropertyGroup
        Get
            Return m_Group
        End Get
    End Property

    ''' <summary>
    ''' Finds the panel built for a property group among the controls of a container, and among
    ''' their children too when recursive is True. Nothing when there is none.
    ''' </summary>
    Public Shared Function FindLabeledPropertyGroupPanel(container As Control, group As PropertyGroup, recursive As Boolean) As LabeledPropertyGroupPanel
        For Each control As Control In container.Controls
            Dim panel As LabeledPropertyGroupPanel = TryCast(control, LabeledPropertyGroupPanel)
            If panel IsNot Nothing AndAlso panel.Group Is group Then
                Return panel
            End If

            If recursive Then
                panel = FindLabeledPropertyGroupPanel(control, group, True)
                If panel IsNot Nothing Then Return panel
            End If
        Next

        Return Nothing
    End Function

End Class
