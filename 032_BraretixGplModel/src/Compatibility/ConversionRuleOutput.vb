Imports Braretix.Gpl.Model.Configuration

Namespace Compatibility

    Public Class ConversionRuleOutput

        Private m_ParentRuleOutput As ConversionRuleOutput
        Private m_Rule As ProjectConversionRule
        ''' <summary>
        ''' Keys are stored lower-cased, so member names are case-insensitive.
        ''' </summary>
        Private m_Values As New Dictionary(Of String, Object)


        ''' <summary>
        ''' Gets the parent ConversionRuleOutput.
        ''' </summary>
        Public ReadOnly Property ParentRuleOutput As ConversionRuleOutput
            Get
                Return m_ParentRuleOutput
            End Get
        End Property

        ''' <summary>
        ''' Gets the ConversionRule from which this output resulted.
        ''' </summary>
        Public ReadOnly Property Rule As ProjectConversionRule
            Get
                Return m_Rule
            End Get
        End Property

        ''' <summary>
        ''' Creates a new ConversionRuleOutput instance.
        ''' </summary>
        Public Sub New(ByVal rule As ProjectConversionRule)
            Me.New(rule, Nothing)
        End Sub

        ''' <summary>
        ''' Creates a new ConversionRuleOutput instance.
        ''' </summary>
        Public Sub New(ByVal rule As ProjectConversionRule, ByVal parentRuleOutput As ConversionRuleOutput)
            m_Rule = rule
            m_ParentRuleOutput = parentRuleOutput
        End Sub


        ''' <summary>
        ''' Sets the value of the specified member.
        ''' </summary>
        Public Sub SetMemberValue(ByVal memberName As String, ByVal value As Object)
            ' ToLower uses the current culture, and a name of Nothing throws.
            memberName = memberName.ToLower

            If m_Values.ContainsKey(memberName) Then
                m_Values(memberName) = value
            Else
                m_Values.Add(memberName, value)
            End If
        End Sub


        ''' <summary>
        ''' Gets the member value having given name.
        ''' </summary>
        Public Function GetMemberValue(ByVal memberName As String) As Object
            ' An unknown name returns Nothing instead of throwing.
            memberName = memberName.ToLower

            If m_Values.ContainsKey(memberName) Then
                Return m_Values(memberName)
            Else
                Return Nothing
            End If
        End Function


        ''' <summary>
        ''' Gets the member value having given name, and converts it to the specified type.
        ''' </summary>
        Public Function GetMemberValue(Of T)(ByVal memberName As String) As T
            ' A missing member converts Nothing to T. For value types this gives the default, for
            ' example 0 for Integer.
            Return CType(GetMemberValue(memberName), T)
        End Function

    End Class

End Namespace
