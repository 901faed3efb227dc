Imports System.Windows.Forms

Namespace UIPlatforms.ResourceViewers

    ''' <summary>
    ''' Grid column displaying objects from the current device
    ''' </summary>
    Public Class CustomTextGridColumn
        Inherits TextGridColumn

        Private m_GetValueCallback As GridColumnGetValueCallback

        Private m_SetValueCallback As GridColumnSetValueCallback

        ''' <summary>
        ''' constructor
        ''' </summary>
        Public Sub New(name As String, grid As ResourceViewGrid, getValueCallback As GridColumnGetValueCallback, setValueCallback As GridColumnSetValueCallback)
            Me.New(name, grid, name, getValueCallback, setValueCallback)
        End Sub

        ''' <summary>
        ''' constructor of a read-only column
        ''' </summary>
        Public Sub New(name As String, grid As ResourceViewGrid, text As String, getValueCallback As GridColumnGetValueCallback)
            Me.New(name, grid, text, getValueCallback, Nothing)
        End Sub

        ''' <summary>
        ''' constructor
        ''' </summary>
        Public Sub New(name As String, grid As ResourceViewGrid, text As String, getValueCallback As GridColumnGetValueCallback, setValueCallback As GridColumnSetValueCallback)
            MyBase.New(name, grid, text)

            Me.m_GetValueCallback = getValueCallback
            Me.m_SetValueCallback = setValueCallback

            ' The column is editable only when a set callback is supplied.
            MyBase.ReadOnly = (Me.m_SetValueCallback Is Nothing)

            MyBase.RefreshOnPropertyChange = True
        End Sub

        ''' <summary>
        ''' gets the value of the column from a resourceWrapper
        ''' </summary>
        Public Overrides Function GetValue(resourceWrapper As ResourceWrapper) As Object
            ' Without a get callback the cell shows Nothing.
            If (Me.m_GetValueCallback IsNot Nothing) Then
                Return Me.m_GetValueCallback.Invoke(resourceWrapper)
            End If
            Return Nothing
        End Function

        ''' <summary>
        ''' Sets the value of the column in the management objects
        ''' </summary>
        Public Overrides Sub SetValue(resourceWrapper As ResourceWrapper, value As Object)
            ' Without a set callback, writes are discarded.
            If (Me.m_SetValueCallback IsNot Nothing) Then
                Me.m_SetValueCallback.Invoke(resourceWrapper, value)
            End If
        End Sub

        ''' <summary>
        ''' Returns a new TextBoxColumn
        ''' </summary>
        Protected Overrides Function GetDataGridViewColumn() As DataGridViewColumn
            Return New DataGridViewTextBoxColumn()
        End Function

    End Class

End Namespace
