' Pairs a state text enumeration with the resource property it is bound to, and resolves that
' enumeration's id through a caller-supplied callback.
Imports Braretix.Gpl.Model.CustomEnumerations

Namespace Configuration.Bacnet

    ''' <summary>
    ''' Holds information about state text and property binding
    ''' </summary>
    Public Class StateTextEnumerationBindingInfo

#Region " Attributes "

        Private m_StateTextEnumeration As Enumeration

        Private m_ResourceProperty As ResourceProperty
        Private m_Callback As FindStateTextEnumerationIdCallback


        Public ReadOnly Property StateTextEnumeration As Enumeration
            Get
                Return m_StateTextEnumeration
            End Get
        End Property

        ''' <summary>
        ''' Gets the property.
        ''' </summary>
        ''' <value>
        ''' The property.
        ''' </value>
        Public ReadOnly Property ResourceProperty() As ResourceProperty
            Get
                Return m_ResourceProperty
            End Get
        End Property

        Private ReadOnly Property Callback As FindStateTextEnumerationIdCallback
            Get
                Return m_Callback
            End Get
        End Property

#End Region

#Region " Methods "

        Public Sub New(stateTextEnum As Enumeration, prop As ResourceProperty, callback As FindStateTextEnumerationIdCallback)
            m_StateTextEnumeration = stateTextEnum
            m_ResourceProperty = prop
            m_Callback = callback
        End Sub

        Public Function FindStateTextEnumerationId() As Integer
            If Me.Callback IsNot Nothing AndAlso Me.ResourceProperty IsNot Nothing Then
                Return Me.Callback.Invoke(Me.ResourceProperty)
            End If

            ' -1 is returned when either the callback or the property is missing. Otherwise the
            ' callback's result for the stored property is returned unchanged.
            Return -1
        End Function

#End Region

    End Class

End Namespace
