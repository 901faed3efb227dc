Option Strict On
Option Explicit On
Option Infer Off

Namespace Configuration.Common

    ''' <summary>
    ''' Attribute used to describe a scene function type.
    ''' </summary>
    <AttributeUsage(AttributeTargets.All)> Public Class SmartVueSceneFunctionTypeAttribute
        Inherits Attribute

        ''' <summary>
        ''' Set only by the constructor. AttributeUsage.All lets this attribute be placed on any
        ''' code element, including enum fields.
        ''' </summary>
        Private m_Type As SmartVueSceneFunctionType


        ''' <summary>
        ''' Gets the scene function type.
        ''' </summary>
        Public ReadOnly Property Type As SmartVueSceneFunctionType
            Get
                Return Me.m_Type
            End Get
        End Property

        ''' <summary>
        ''' Creates a new instance of the SmartVueSceneFunctionTypeAttribute class with the specified type.
        ''' </summary>
        ''' <param name="type">The scene function type.</param>
        Public Sub New(ByVal type As SmartVueSceneFunctionType)
            Me.m_Type = type
        End Sub
    End Class
End Namespace
