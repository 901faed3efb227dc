''' <summary>
''' Declares a public class that holds no members, state or behaviour.
''' </summary>
Public Class BinaryTextEditor

End Class
