' Defines an attribute for enums or enum fields that carries one Type, fixed when the attribute is
' built and read back through the Type property.
Namespace Graphics.TrendLog

    <AttributeUsage(AttributeTargets.Enum Or AttributeTargets.Field)> _
    Public Class TypeAttribute
        Inherits Attribute

#Region "Fields"

        Private m_Type As Type

#End Region

#Region "Properties"

        ReadOnly Property Type() As Type
            Get
                Return m_Type
            End Get
        End Property

#End Region

#Region "Constructors"

        Sub New(ByVal value As Type)
            MyBase.New()
            m_Type = value
        End Sub

#End Region

    End Class

End Namespace
