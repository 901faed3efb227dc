' Event data that carries a single ProgramaticObject, passed to the constructor or set later
' through the read-write property; it stays Nothing when the parameterless constructor is used.
Namespace Model
    Public Class ProgramaticObjectEventArgs
        Inherits EventArgs

        ' Fields
        Private m_ProgramaticObject As ProgramaticObject

        ' Methods
        Public Sub New()
        End Sub

        Public Sub New(ByVal programaticObject As ProgramaticObject)
            Me.m_ProgramaticObject = programaticObject
        End Sub


        ' Properties
        Public Property ProgramaticObject() As ProgramaticObject
            Get
                Return Me.m_ProgramaticObject
            End Get
            Set(ByVal value As ProgramaticObject)
                Me.m_ProgramaticObject = value
            End Set
        End Property
    End Class
End Namespace
