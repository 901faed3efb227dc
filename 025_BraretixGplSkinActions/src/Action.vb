''' <summary>
''' Action abstract class.
''' </summary>
Public MustInherit Class Action

    ''' <summary>
    ''' Applies this action to value; params carry any extra input a subclass needs.
    ''' </summary>
    Public MustOverride Sub Execute(ByVal value As Object, ByVal ParamArray params() As Object)

End Class
