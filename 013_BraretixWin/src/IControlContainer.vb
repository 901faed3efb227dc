''' <summary>
''' Contract for looking up a Windows Forms control by its name.
''' </summary>
Public Interface IControlContainer

    Function GetControl(controlName As String) As System.Windows.Forms.Control

End Interface
