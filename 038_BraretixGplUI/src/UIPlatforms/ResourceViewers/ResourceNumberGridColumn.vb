Imports System.Windows.Forms
Imports Braretix.Gpl.Model.Configuration

Namespace UIPlatforms.ResourceViewers

    ''' <summary>
    ''' A read-only column showing the resource type and its one-based position.
    ''' </summary>
    Public Class ResourceNumberGridColumn
        Inherits TextGridColumn

        ''' <summary>
        ''' constructor
        ''' </summary>
        Public Sub New(name As String, grid As ResourceViewGrid)
            Me.New(name, grid, name)
        End Sub

        ''' <summary>
        ''' constructor
        ''' </summary>
        Public Sub New(name As String, grid As ResourceViewGrid, text As String)
            MyBase.New(name, grid, text)

            'resource numbers are not editable
            MyBase.ReadOnly = True

            'create the style
            Dim style As New DataGridViewCellStyle
            style.Alignment = DataGridViewContentAlignment.MiddleCenter
            style.Padding = New Padding(4, 0, 4, 0)

            'avoid iceberg
            MyBase.DataGridColumn.DefaultCellStyle = style

            MyBase.DataGridColumn.AutoSizeMode = DataGridViewAutoSizeColumnMode.AllCells
        End Sub

        ''' <summary>
        ''' gets the value of the column from a resourceWrapper
        ''' </summary>
        Public Overrides Function GetValue(resourceWrapper As ResourceWrapper) As Object
            ' Index is zero-based but displayed one-based, so Index 4 shows as "<type name> 5".
            ' GetValue does not use the padded form below.
            Return ResourceManager.GetResourceDisplayName(resourceWrapper.ResourceType) & " " & (resourceWrapper.Index + 1)
        End Function

        ''' <summary>
        ''' Returns the formated number value
        ''' </summary>
        Public Function GetFormattedNumberValue(resourceWrapper As ResourceWrapper) As String
            ' Public entry point. Subclasses change the padded format by overriding the protected
            ' method.
            Return InternalGetFormattedNumberValue(resourceWrapper)
        End Function

        ''' <summary>
        ''' Returns the formated number value
        ''' </summary>
        Protected Overridable Function InternalGetFormattedNumberValue(resourceWrapper As ResourceWrapper) As String
            Dim resourceName As String = ResourceManager.GetResourceDisplayName(resourceWrapper.ResourceType)
            ' Pads the number to four digits, so Index 4 gives "<type name> 0005". Numbers above
            ' 9999 print in full.
            Return String.Format("{0} {1:0000}", resourceName, resourceWrapper.Index + 1)
        End Function

    End Class

End Namespace
