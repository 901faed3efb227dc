' Pairs a fixed string key with an object reference that can be reassigned. Clone creates a new
' pair pointing at the same key and the same object.
Namespace Identity
Public Class Identity
    Implements ICloneable

#Region "Public members"
	Public ReadOnly Key As String
	Public [Object] As Object
#End Region

#Region "Ctor"
	Public Sub New(key As String)
		Me.New(key, Nothing)
	End Sub

	Public Sub New(key As String, obj As Object)
		Me.Key = key
        Me.Object = obj
	End Sub
#End Region

#Region "Public methods"
	Public Function Clone() As Object Implements System.ICloneable.Clone
		Return New Identity(Key, [Object])
	End Function
#End Region
End Class
End Namespace
