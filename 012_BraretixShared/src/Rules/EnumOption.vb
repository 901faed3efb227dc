' Numeric rule option whose value is meant to be one of a named set of numbers read from XML. The
' numeric value, limits and change tracking all come from NumericOption. Members supplies the name
' and number pairs, and IEnumMemberProvider exposes them with NumericValue.
Imports System
Imports System.Collections.Generic
Imports System.Globalization
Imports System.Xml
Imports Braretix.Shared.Properties
Imports Braretix.Shared.Xml

Namespace Rules

Public Class EnumOption
    Inherits NumericOption
    Implements IEnumMemberProvider

#Region " Private members "

    Private m_Value As Double
    Private m_OldValue As Double

    Private m_Members As List(Of PropertyEnumMember)

#End Region

    Public ReadOnly Property Members As List(Of PropertyEnumMember)
        Get
            Return m_Members
        End Get
    End Property

#Region " Constructors "

    Public Sub New(owner As Object, name As String)
        MyBase.new(owner, name)
        m_Members = New List(Of PropertyEnumMember)
    End Sub

    Public Sub New(owner As Object, xmlNode As XmlNode)
        MyBase.new(owner, xmlNode)
        m_Members = New List(Of PropertyEnumMember)
        ' Each Members/Member child gives a name and an invariant-culture number, so value="2"
        ' name="High" adds High with 2.0.
        For Each memberNode As XmlNode In xmlNode.SelectNodes("Members/Member")
            Dim membername As String = XmlTools.GetAttributeValue("name", memberNode)
            Dim membervalue As String = XmlTools.GetAttributeValue("value", memberNode)
            Members.Add(New PropertyEnumMember(Convert.ToDouble(membervalue, System.Globalization.CultureInfo.InvariantCulture), membername))
        Next
    End Sub

#End Region

    Private Function GetEnumMembers() As List(Of PropertyEnumMember) Implements IEnumMemberProvider.GetMembers
        Return Members
    End Function

    ''' <summary>
    ''' Reads and writes go through the inherited Value, so the enum view and the numeric option
    ''' share one stored number and one set of change events.
    ''' </summary>
    Public Shadows Property NumericValue As Double Implements IEnumMemberProvider.NumericValue
        Get
            Return Value
        End Get
        Set(value As Double)
            Me.Value = value
        End Set
    End Property

End Class

End Namespace
