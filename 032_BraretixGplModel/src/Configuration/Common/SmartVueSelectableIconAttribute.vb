Option Strict On
Option Explicit On
Option Infer Off

Namespace Configuration.Common

    ''' <summary>
    ''' Attribute used to describe a scene function that has one or more selectable icons.
    ''' </summary>
    <AttributeUsage(AttributeTargets.Enum)> Public Class SmartVueSelectableIconAttribute
        Inherits Attribute

        ''' <summary>
        ''' Stored exactly as given, with no check for zero or negative counts. AttributeUsage
        ''' allows this attribute only on enum types.
        ''' </summary>
        Private m_NumberOfSelectableIcons As Integer


        ''' <summary>
        ''' Gets the number of selectable icons.
        ''' </summary>
        Public ReadOnly Property NumberOfSelectableIcons As Integer
            Get
                Return Me.m_NumberOfSelectableIcons
            End Get
        End Property

        ''' <summary>
        ''' Creates a new instance of the SmartVueSelectableIconAttribute class.
        ''' </summary>
        ''' <param name="numberOfSelectableIcons">The number of selectable icons.</param>
        Public Sub New(ByVal numberOfSelectableIcons As Integer)
            Me.m_NumberOfSelectableIcons = numberOfSelectableIcons
        End Sub
    End Class
End Namespace
