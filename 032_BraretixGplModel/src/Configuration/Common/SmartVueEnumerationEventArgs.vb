Option Strict On
Option Explicit On
Option Infer Off

Namespace Configuration.Common

    ''' <summary>
    ''' Class containing information about an enumeration that has been compiled.
    ''' </summary>
    Public Class SmartVueEnumerationEventArgs
        Inherits EventArgs

        ''' <summary>
        ''' Assigned only in the constructor, so the enumeration stays the same for every handler of
        ''' the event. It can be Nothing if Nothing was passed in.
        ''' </summary>
        Private m_Enumeration As SmartVueEnumeration


        ''' <summary>
        ''' Gets the enumeration to which these event arguments refer.
        ''' </summary>
        Public ReadOnly Property Enumeration As SmartVueEnumeration
            Get
                Return Me.m_Enumeration
            End Get
        End Property


        ''' <summary>
        ''' Creates a new instance of the SmartVueEnumerationEventArgs class referring to the specified enumeration.
        ''' </summary>
        ''' <param name="enumeration">The enumeration to which these event arguments refer.</param>
        Public Sub New(ByVal enumeration As SmartVueEnumeration)
            Me.m_Enumeration = enumeration
        End Sub
    End Class
End Namespace
