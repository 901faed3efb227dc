' Boolean rule option that keeps a current value and a committed baseline. Save moves the baseline
' to the current value. Cancel restores the baseline, and HasChanged compares the two. SetValue
' and FastSetValue change the current value and raise ValueChanged; only SetValue checks read-only
' status and skips the event when nothing changes.
Imports System
Imports System.Xml
Imports Braretix.Shared.Properties
Imports Braretix.Shared.Xml

Namespace Rules

Public Class BooleanOption
    Inherits RuleOption

    Private m_Value As Boolean
    Private m_OldValue As Boolean

    Public Overloads Property Value As Boolean
        Get
            Return CType(MyBase.Value, Boolean)
        End Get
        Set(value As Boolean)
            MyBase.Value = value
        End Set
    End Property

    Public Overrides ReadOnly Property ValueType As System.Type
        Get
            Return GetType(Boolean)
        End Get
    End Property

    Public Sub New(owner As Object, name As String)
        MyBase.new(owner, name)
    End Sub

    Public Sub New(owner As Object, xmlNode As XmlNode)
        MyBase.new(owner, xmlNode)
        ' The "defaultValue" attribute, or "false" when it is missing, is converted with CType, so
        ' "true" gives True. It becomes both the current value and the baseline, so a freshly
        ' loaded option reports no change.
        m_Value = CType(XmlTools.GetAttributeValue("defaultValue", xmlNode, "false"), Boolean)
        m_OldValue = m_Value
    End Sub

    Public Overrides Sub Save(force As Boolean)
        m_OldValue = m_Value
    End Sub

    Public Overrides Sub Cancel()
        If HasChanged() Then
            ' The event args are built before reverting, so they carry the discarded value as old
            ' and the baseline as new. The event is raised only when the value actually differs.
            Dim e As New PropertyValueChangedEventArgs(Me, m_Value, m_OldValue)
            m_Value = m_OldValue
            OnValueChanged(e)
        Else
            m_Value = m_OldValue
        End If
    End Sub

    Public Overrides Function HasChanged() As Boolean
        Return Not Object.Equals(m_Value, m_OldValue)
    End Function

    Protected Overrides Function GetValue() As Object
        Return m_Value
    End Function

    Protected Overrides Sub SetValue(value As Object)
        If IsReadOnly Then
            Throw New InvalidOperationException(String.Format("The property ""{0}"" of the object ""{1}"" is readonly.", Name, Owner.GetType))
        Else
            ' Assigning the same value raises no event.
            If m_Value <> value Then
                Dim e As New PropertyValueChangedEventArgs(Me, m_Value, value)
                m_Value = CType(value, Boolean)
                OnValueChanged(e)
            End If
        End If
    End Sub

    Public Overrides Sub FastSetValue(value As Object)
        ' Unlike SetValue, this ignores IsReadOnly and raises ValueChanged even when the value is
        ' unchanged.
        Dim e As New PropertyValueChangedEventArgs(Me, m_Value, value)
        m_Value = CType(value, Boolean)
        OnValueChanged(e)
    End Sub

End Class

End Namespace
