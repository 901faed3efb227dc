' Represents one message tag, built either from a whitespace-separated tag line or from separate
' values. GetDefinitionString writes it back out as a two-line TAG definition. Name, index and
' direction are fixed once construction finishes, while Bindable and the sort fields stay
' writable.
Imports System.Text.RegularExpressions

Namespace Lon.Xif
Public Class MessageTag

    Private m_Name As String
    Private m_Index As Integer
    Private m_Direction As MessageTagDirection

    Private m_SortValue As String
    Private m_SortKey As String = "9999"
    Private m_Bindable As Boolean

    Public Property Bindable As Boolean
        Get
            Return Me.m_Bindable
        End Get
        Set(ByVal value As Boolean)
            Me.m_Bindable = value
        End Set
    End Property

    Friend Property SortKey As String
        Get
            Return Me.m_SortKey
        End Get
        Set(ByVal value As String)
            Me.m_SortKey = value
        End Set
    End Property

    Friend Property SortValue As String
        Get
            Return Me.m_SortValue
        End Get
        Set(ByVal value As String)
            Me.m_SortValue = value
        End Set
    End Property

    Public ReadOnly Property Name As String
        Get
            Return Me.m_Name
        End Get
    End Property

    Public ReadOnly Property Index As Integer
        Get
            Return Me.m_Index
        End Get
    End Property

    Public ReadOnly Property Direction As MessageTagDirection
        Get
            Return Me.m_Direction
        End Get
    End Property

    Public Sub New(messageTagString As String, index As Integer)
        Dim matchBase As Match
        Dim pattern As String = String.Empty
        pattern = pattern + "(?<TagName>\w+)\s*"
        pattern = pattern + "(?<BindFlag>\d+)\s*"
        pattern = pattern + "(?<AvgRate>\d+)\s*"
        pattern = pattern + "(?<MaxRate>\d+)\s*"
        pattern = pattern + "(?<Zero1>\d+)\s*"
        pattern = pattern + "(?<Zero2>\d+)\s*"
        pattern = pattern + "(?<Direction>\d+)\s*"

        ' The pattern is not anchored, so the first name followed by six numbers anywhere in the
        ' string matches. Only the name, bind flag and direction groups are used. For "myTag 1 15
        ' 15 0 0 1" the tag is myTag, bindable, with direction 1.
        matchBase = System.Text.RegularExpressions.Regex.Match(messageTagString, pattern)
        ' If the string does not match, Name stays Nothing, Bindable False and Direction at the
        ' enum's zero value; the index is still stored.
        If matchBase.Success Then
            Me.m_Name = matchBase.Groups.Item("TagName").Value
            Me.Bindable = matchBase.Groups.Item("BindFlag").Value.Equals("1")
            Me.m_Direction = CInt(matchBase.Groups.Item("Direction").Value)
        End If
        Me.m_Index = index

    End Sub

    Public Sub New(name As String, bindable As Boolean, flag As String, index As Integer)
        Me.m_Name = name
        Me.Bindable = bindable
        ' Only a flag equal to "input" gives Input; every other value, including Nothing, gives
        ' Output.
        Me.m_Direction = IIf(flag = "input", MessageTagDirection.Input, MessageTagDirection.Output)
        Me.m_Index = index
    End Sub

    Public Function GetDefinitionString() As String
        Dim messageTagFormat = "TAG {0} {1} 0 0 0{3}0 {2} 63 1 0 1 0 1 0 1 0 0 0{3}"

        ' {3} inserts Environment.NewLine, so the result spans two lines, each ending with a
        ' newline. For tag myTag, bindable, with direction value 1, it is "TAG myTag 1 0 0 0" and
        ' then "0 1 63 1 0 1 0 1 0 1 0 0 0".
        Return String.Format(messageTagFormat, Me.m_Name, IIf(Me.Bindable, 1, 0), CInt(Me.m_Direction), Environment.NewLine)
    End Function

End Class
End Namespace
