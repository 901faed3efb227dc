Namespace Controls
    ''' <summary>
    ''' Represents a text box.
    ''' 
    ''' </summary>
    ''' <remarks></remarks>
    Public Class TextBox
        Inherits System.Windows.Forms.TextBox

    End Class
End Namespace
