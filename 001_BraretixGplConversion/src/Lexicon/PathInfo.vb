' Wraps a path stored as an array of segments, together with a binding-path flag and a changed
' counter. Path joins the segments with "/", so {"Data","Motor","Speed"} becomes
' "Data/Motor/Speed".
Namespace Lexicon
    Public Class PathInfo
        Inherits BasicInfo


        Public Property BindingPath As Boolean

        Private _Value As String()
        Public ReadOnly Property Value As String()
            Get
                Return _Value
            End Get
        End Property


        Private _PathChangedCount As Integer
        Public Property PathChangedCount As Integer
            Get
                Return Me._PathChangedCount
            End Get
            Set(value As Integer)
                Me._PathChangedCount = value
            End Set
        End Property

        Public Sub New(path As String())
            _Value = path
        End Sub
        Public Function Path() As String
            Return String.Join("/", Me.Value)
        End Function

    End Class
End Namespace
