' Marks a field or property as controller specific and applies incoming values to it. IsSpecific
' is also exposed as IBooleanAttribute.IsTrue. ApplyValue acts only when IsSpecific is True: it
' writes the value through the optional applicator delegate or through FastSetValue, and then
' saves the property.
Option Strict On
Option Explicit On

Imports Braretix.Shared.Properties

Namespace Configuration
    ''' <summary>
    ''' Describes an attribute for a property to be considered as controller specific.
    ''' </summary>
    <System.AttributeUsage(AttributeTargets.Field Or AttributeTargets.Property, AllowMultiple:=False)>
    Public NotInheritable Class ControllerSpecificPropertyAttribute
        Inherits System.Attribute
        Implements IBooleanAttribute


        Private m_IsSpecific As Boolean
        ''' <summary>
        ''' Optional; when Nothing, ApplyValue falls back to the property's FastSetValue.
        ''' </summary>
        Private m_ValueApplicator As System.Action(Of ObjectProperty, Object)

        Public ReadOnly Property IsSpecific As Boolean
            Get
                Return m_IsSpecific
            End Get
        End Property

        ''' <summary>
        ''' Chains to the full constructor with no applicator.
        ''' </summary>
        Public Sub New(isSpecific As Boolean)
            Me.New(isSpecific, Nothing)
        End Sub

        ''' <summary>
        ''' Create a new <see cref="ControllerSpecificPropertyAttribute"/> instance.
        ''' </summary>
        Public Sub New(isSpecific As Boolean, valueApplicator As System.Action(Of ObjectProperty, Object))
            MyBase.New()
            m_IsSpecific = isSpecific
            m_ValueApplicator = valueApplicator
        End Sub

        ''' <summary>
        ''' Implemented privately, so the flag is reached through the interface or through
        ''' IsSpecific.
        ''' </summary>
        Private ReadOnly Property IBooleanAttribute_IsTrue As Boolean Implements IBooleanAttribute.IsTrue
            Get
                Return IsSpecific
            End Get
        End Property

        Public Sub ApplyValue(prop As ObjectProperty, value As System.Object)
            ' For a non-specific attribute, ApplyValue neither sets nor saves.
            If m_IsSpecific Then
                If m_ValueApplicator IsNot Nothing Then
                    m_ValueApplicator(prop, value)
                Else
                    prop.FastSetValue(value)
                End If
                ' Save runs after either way of setting the value.
                prop.Save()
            End If
        End Sub

    End Class

End Namespace
