' Extends the base action info with a boolean toggle whose state picks which of two captions Text
' returns; each constructor passes its leading arguments to the base, then stores both captions.
Imports System.Drawing

Namespace Shapes
    Public Class ShapeToggleActionInfo
        Inherits ShapeActionInfo

#Region " Fields "

        ''' <summary>
        ''' Starts as True, so Text returns the on caption until ToggleOnValue is set to False.
        ''' </summary>
        Private m_ToggleOnValue As Boolean = True
        Private m_ToggleOnText As String
        Private m_ToggleOffText As String

#End Region

#Region " Properties "

        ''' <summary>
        ''' Replaces the base text: the text argument given to a constructor goes only to the base
        ''' and is not returned here, and a Nothing caption is returned as is.
        ''' </summary>
        Public Overrides ReadOnly Property Text As String
            Get
                If ToggleOnValue = False Then
                    Return m_ToggleOffText
                Else
                    Return m_ToggleOnText
                End If
            End Get
        End Property

        Public Property ToggleOnValue As Boolean
            Get
                Return m_ToggleOnValue
            End Get
            Set(value As Boolean)
                ' No change notification is raised, so the new caption appears only when Text is
                ' next read.
                m_ToggleOnValue = value
            End Set
        End Property

#End Region

#Region " Constructor "

        Public Sub New(text As String, smallImage As Image, callback As ObjectActionCallback, toggleOnText As String, toggleOffText As String)
            MyBase.New(text, smallImage, callback)

            InitialeToggleTexts(toggleOnText, toggleOffText)
        End Sub

        Public Sub New(text As String, smallImage As Image, callback As ObjectActionCallback, description As String, defaultWeight As Integer, toggleOnText As String, toggleOffText As String)
            MyBase.New(text, smallImage, callback, description, defaultWeight)

            InitialeToggleTexts(toggleOnText, toggleOffText)
        End Sub

        Public Sub New(text As String, smallImage As Image, callback As ObjectActionCallback, description As String, defaultWeight As Integer,
                       queryCallback As ObjectActionQueryCallback, toggleOnText As String, toggleOffText As String)
            MyBase.New(text, smallImage, callback, description, defaultWeight, queryCallback)

            InitialeToggleTexts(toggleOnText, toggleOffText)
        End Sub

        ''' <summary>
        ''' All three constructors call this after the base constructor runs.
        ''' </summary>
        Private Sub InitialeToggleTexts(toggleOnText As String, toggleOffText As String)
            m_ToggleOnText = toggleOnText
            m_ToggleOffText = toggleOffText
        End Sub

#End Region

    End Class

End Namespace
