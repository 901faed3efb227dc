Imports System.Text.RegularExpressions

Namespace Properties

    ''' <summary>
    ''' The Regular Expression validator attribute.
    ''' </summary>
    ''' <remarks></remarks>
    <AttributeUsage(AttributeTargets.Property Or AttributeTargets.Field, AllowMultiple:=True)> _
    Public Class RegexValidatorAttribute : Inherits ValidatorAttribute

#Region " Private Members "

        ''' <summary>
        ''' The regular expression.
        ''' </summary>
        ''' <remarks></remarks>
        Private m_RegexPattern As String

        ''' <summary>
        ''' The custom error message.
        ''' </summary>
        ''' <remarks></remarks>
        Private m_CustomErrorMessage As String

#End Region 'Private Members

#Region " Properties "

        ''' <summary>
        ''' Gets the Regular expression.
        ''' </summary>
        Public ReadOnly Property RegexPattern() As String
            Get
                Return Me.m_RegexPattern
            End Get
        End Property

        ''' <summary>
        ''' Gets the custom error message.
        ''' </summary>
        Public ReadOnly Property CustomErrorMessage() As String
            Get
                Return Me.m_CustomErrorMessage
            End Get
        End Property

#End Region 'Properties

#Region " Public Methods "

        ''' <summary>
        ''' Initializes a new instance of the RegexValidatorAttribute class.
        ''' </summary>
        ''' <param name="regexPattern">The regular expression.</param>
        Public Sub New(ByVal regexPattern As String)
            ' A Nothing pattern makes Validate throw ArgumentNullException from Regex.IsMatch once
            ' a value reaches the match. AllowMultiple is True, so several patterns can sit on one
            ' member.
            Me.m_RegexPattern = regexPattern
        End Sub

        ''' <summary>
        ''' Initializes a new instance of the RegexValidatorAttribute class.
        ''' </summary>
        ''' <param name="regexPattern">The regular expression.</param>
        ''' <param name="customErrorMessage">The custom error message.</param>
        Public Sub New(ByVal regexPattern As String, ByVal customErrorMessage As String)
            Me.m_RegexPattern = regexPattern
            Me.m_CustomErrorMessage = customErrorMessage
        End Sub

        ''' <summary>
        ''' Validate the value.
        ''' </summary>
        ''' <param name="prop">The ObjectProperty be validated.</param>
        ''' <param name="value">The value to be validated.</param>
        ''' <returns>The (corrected if needed) value.</returns>
        ''' <remarks></remarks>
        Public Overrides Function Validate(ByVal prop As ObjectProperty, ByVal value As Object) As Object

            ' With no owner the value is accepted unchecked.
            If prop.Owner Is Nothing Then
                Return value
            End If

            ' Nothing is accepted, but an empty string is still tested against the pattern.
            If value Is Nothing Then
                Return value
            End If

            'If IsMatch return false, the throw an exception, otherwise, return value
            If Not Regex.IsMatch(value.ToString, Me.RegexPattern) Then
                ' IsMatch searches anywhere in the text, so pattern \d+ accepts "abc1"; ^ and $
                ' are needed to check the whole value.
                If String.IsNullOrEmpty(Me.CustomErrorMessage) Then
                    Throw New System.ArgumentException(String.Format("The value '{0}' doesn't match the required format {1}.", value.ToString, Me.RegexPattern))
                Else
                    ' A non-empty custom message replaces the default one completely, without the
                    ' value or the pattern.
                    Throw New System.ArgumentException(Me.CustomErrorMessage)
                End If
            End If

            Return value

        End Function

#End Region 'Public Methods

    End Class

End Namespace 'Braretix.Shared.Properties
