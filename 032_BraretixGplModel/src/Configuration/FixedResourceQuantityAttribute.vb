' Attribute that attaches one integer quantity to a class, at most once per class. The number is
' kept exactly as given and exposed read-only.
Namespace Configuration
    <AttributeUsage(AttributeTargets.Class, AllowMultiple:=False)>
    Public Class FixedResourceQuantityAttribute
        Inherits Attribute

        Private m_Quantity As Integer
        Public ReadOnly Property Quantity As Integer
            Get
                Return m_Quantity
            End Get
        End Property

        Public Sub New(quantity As Integer)
            m_Quantity = quantity
        End Sub
    End Class
End Namespace
