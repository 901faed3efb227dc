Imports System.Windows.Forms
Imports Braretix.Gpl.Model.Shapes.Blocks


Namespace Utils
''' <summary>
''' For the selected blocks, builds one menu entry per port display name, holding its check state
''' and whether it can be toggled.
''' </summary>
Public Class PortVisibilityManager
    Public Sub New()
        'Nothing
    End Sub
    ''' <summary>
    ''' Objects that are not Block are skipped. With no blocks the dictionary is empty, and
    ''' selectedObjects must not be Nothing.
    ''' </summary>
    Public Function ManageInputs(ByVal selectedObjects() As Object) As Dictionary(Of String, PortVisibilityMappedValues)
        'Create a Dictionary containing the PortNames + it's current visiblity state. If a port is invisible then it s checkbox is unchecked
        Dim ports As New Dictionary(Of String, PortVisibilityMappedValues)

        'Iterate through the selected objects to set the checkBoxState correctly
        For Each obj As Object In selectedObjects
            'The selected object must be a block (the menu is disabled if no block is selected)
            If TypeOf obj Is Block Then
                'Iterate through the block's DataInput Ports (all data input have the same visibility state)
                For Each port As Port In CType(obj, Block).InputPorts
                    EvaluatePortCheckState(port, ports)
                Next
            End If
        Next

        'Return the dictionary to be used by the VisibilityMenu load function to set the correct menuItem check state
        Return ports
    End Function
    Public Function ManageOutputs(ByVal selectedObjects() As Object) As Dictionary(Of String, PortVisibilityMappedValues)
        'Create a Dictionary containing the PortNames + it's current visiblity state. If a port is invisible then it s checkbox is unchecked
        Dim ports As New Dictionary(Of String, PortVisibilityMappedValues)

        'Iterate through the selected objects to set the checkBoxState correctly
        For Each obj As Object In selectedObjects
            'The selected object must be a block (the menu is disabled if no block is selected)
            If TypeOf obj Is Block Then
                'Iterate through the block's output ports
                For Each port As Port In CType(obj, Block).OutputPorts
                    EvaluatePortCheckState(port, ports)
                Next
            End If
        Next

        'Return the dictionary to be used by the VisibilityMenu load function to set the correct menuItem check state
        Return ports
    End Function

    ''' <summary>
    ''' Entries are keyed by DisplayName, so same-named ports on several blocks share one entry, and
    ''' ProgramOnly ports are never listed. Two ports visible give Checked, two hidden give
    ''' Unchecked, and one visible with one hidden gives Indeterminate.
    ''' </summary>
    Private Sub EvaluatePortCheckState(port As Port, portNames As Dictionary(Of String, PortVisibilityMappedValues))

        'Add the ports with the port.DisplayName as key because the string to be customized is the displayName
        'PortNames are used by the VisibilityMenu load to set the correct checkState 
        'The object's name does not matter, what matters is the DisplayName which is the text displayed for the port.
        If port.ProgramOnly Then Exit Sub

        If portNames.ContainsKey(port.DisplayName) Then
            ' Only a False flag is updated: one port that is neither must-be-connected nor
            ' externally connected enables the item, and it then stays enabled.
            If portNames(port.DisplayName).MenuEnable = False Then
                portNames(port.DisplayName).MenuEnable = (Not port.MustBeConnected AndAlso Not port.HasExternalConnections)
            End If
            ' Indeterminate is final; later ports cannot turn it back into Checked or Unchecked.
            If Not portNames(port.DisplayName).Checked = CheckState.Indeterminate Then
                'CheckState change to indeterminate if selected objects (blocks) have different visibility state
                If portNames(port.DisplayName).Checked = CheckState.Checked AndAlso Not port.Visible Then
                    portNames(port.DisplayName).Checked = CheckState.Indeterminate
                    Exit Sub
                ElseIf portNames(port.DisplayName).Checked = CheckState.Unchecked AndAlso port.Visible Then
                    portNames(port.DisplayName).Checked = CheckState.Indeterminate
                    Exit Sub
                End If
            End If
        Else
            'First check the visibility status, and then check if the port can be drilled to program level
            If port.Visible Then
                portNames.Add(port.DisplayName, New PortVisibilityMappedValues(CheckState.Checked, (Not port.MustBeConnected AndAlso Not port.HasExternalConnections)))
            Else
                portNames.Add(port.DisplayName, New PortVisibilityMappedValues(CheckState.Unchecked, (Not port.MustBeConnected AndAlso Not port.HasExternalConnections)))
            End If
        End If
    End Sub
End Class
End Namespace
