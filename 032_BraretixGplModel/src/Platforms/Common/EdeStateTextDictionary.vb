' Maps small integer keys to arrays of state texts for the EDE state-text file, giving one key to
' each distinct text list. The constructor seeds key 1 with Active and Inactive. Add turns a
' supported format into its text list, and AddArray reuses the key of an equal list or adds the
' list under the next key. The longest list seen sets MaxMemberCount, which the exporter uses for
' its header columns and GetEdeString uses to pad each row to that width.
Imports Braretix.Gpl.Model.CustomEnumerations
Imports Braretix.Gpl.Model.Shapes.Blocks

Namespace Platforms.Common
    Public Class EdeStateTextDictionary
        Inherits System.Collections.Generic.Dictionary(Of Integer, String())
        ' ********************************************************************************
        '   Fields
        ' ********************************************************************************
        Private m_MaxElementCount As Integer = 0
        Private m_ReMap As New Dictionary(Of Integer, Integer)
        Private m_Project As Project
        Public ReadOnly Property MaxMemberCount() As Integer
            Get
                Return m_MaxElementCount
            End Get
        End Property
        Public Sub New(project As Project)
            m_Project = project
            Me.AddArray(New String() {"Active", "Inactive"})
        End Sub
        ''' <summary>
        ''' The types are compared exactly, so a subclass of a supported format is rejected.
        ''' BooleanFormat yields TrueText before FalseText. The returned key is the state-text
        ''' reference for the format.
        ''' </summary>
        Public Function Add(format As Object) As Integer
            Dim list As New List(Of String)
            Dim type As Type = format.GetType

            If type = GetType(Enumeration) Then
                With DirectCast(format, Enumeration)
                    For Each member As FixedValueEnumerationMember In .Members
                        list.Add(member.TextValue)
                    Next
                End With

            ElseIf type = GetType(BooleanFormat) Then
                With DirectCast(format, BooleanFormat)
                    list.Add(.TrueText)
                    list.Add(.FalseText)
                End With

            ElseIf type = GetType(EnumFormat) Then
                With DirectCast(format, EnumFormat)
                    For Each member As FixedValueEnumerationMember In .GetEnumeration(m_Project).Members
                        list.Add(member.TextValue)
                    Next
                End With
            Else
                Throw New Exception($"{format.GetType.Name} not supported by EdeStateTextDictionary class.")
            End If
            Return AddArray(list.ToArray())
        End Function
        ''' <summary>
        ''' Accepts the same exact types that Add handles, so callers can test a format first
        ''' instead of catching the exception from Add; Nothing gives False.
        ''' </summary>
        Public Function IsSupportedFormat(format As Object) As Boolean
            Dim result As Boolean = False
            If format IsNot Nothing Then
                Select Case format.GetType
                    Case GetType(Enumeration), GetType(BooleanFormat), GetType(EnumFormat)
                        result = True
                End Select
            End If
            Return result
        End Function
        Public Function GetEdeString(key As Integer, delimiter As Char) As String
            Dim EdeFormat As String = $"{key}{delimiter}"
            ' Item throws if the key was never given out.
            EdeFormat &= String.Join(delimiter, Item(key))
            ' Arrays shorter than MaxMemberCount are padded with empty columns up to it. Example:
            ' with a maximum of 4, {"On","Off"} under key 3 gives "3;On;Off;;". That is 5 fields,
            ' the same as the header.
            If Item(key).Count < m_MaxElementCount Then
                EdeFormat &= New String(delimiter, m_MaxElementCount - Item(key).Count)
            End If
            Return EdeFormat
        End Function
        Private Function AddArray(values As String()) As Integer
            ' Linear search for an equal array; Integer.MinValue marks no match and cannot collide
            ' with a real key, because keys start at 1.
            Dim key As Integer = Me.Where(Function(ByVal keyValuePair As KeyValuePair(Of Integer, String())) ArraysMatch(keyValuePair.Value, values)).Select(Function(ByVal keyValuePair As KeyValuePair(Of Integer, String())) keyValuePair.Key).DefaultIfEmpty(Integer.MinValue).FirstOrDefault

            If key <> Integer.MinValue Then
                Return key
            Else
                m_MaxElementCount = Math.Max(m_MaxElementCount, values.Length)
                ' When entries are only added here, keys run 1, 2, 3 and so on; after the seeded
                ' entry, the first new list gets key 2.
                key = Me.Count + 1
                MyBase.Add(key, values)
            End If


            Return key
        End Function
        Private Function ArraysMatch(ar1 As String(), ar2 As String()) As Boolean
            ' Element order matters, so {"On","Off"} and {"Off","On"} get separate keys.
            If ar1.Length <> ar2.Length Then Return False
            For i As Integer = 0 To ar1.Length - 1
                If ar1(i) <> ar2(i) Then Return False
            Next
            Return True
        End Function
    End Class
End Namespace
