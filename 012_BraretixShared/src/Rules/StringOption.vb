' A string-valued rule option that keeps a current value and a last-saved value: Save makes the
' current value the saved one, Cancel restores the saved one, and HasChanged compares the two.
' Changes made through SetValue, FastSetValue or Cancel raise the value-changed event through
' OnValueChanged, carrying the before and after values.
Imports System.Xml

Imports Braretix.Shared.Properties

Namespace Rules

    Public Class StringOption
        Inherits RuleOption

        Private m_Value As String
        Private m_OldValue As String

        Public Shadows Property Value() As String
            Get
                Return CStr(MyBase.Value)
            End Get
            Set(ByVal value As String)
                MyBase.Value = value
            End Set
        End Property

        Public Overrides ReadOnly Property ValueType() As System.Type
            Get
                Return GetType(String)
            End Get
        End Property

        Public Sub New(ByVal owner As Object, ByVal name As String)
            MyBase.New(owner, name)
        End Sub

        Public Sub New(ByVal owner As Object, ByVal xmlNode As XmlNode)
            MyBase.New(owner, xmlNode)
            ' A missing defaultValue attribute gives an empty string. The loaded value is also
            ' the saved value until Save runs.
            m_Value = Xml.XmlTools.GetAttributeValue("defaultValue", xmlNode, String.Empty)
            m_OldValue = m_Value
        End Sub

        Public Overrides Sub Save(ByVal force As Boolean)
            m_OldValue = m_Value
        End Sub

        Public Overrides Sub Cancel()
            If Me.HasChanged() Then
                ' The event arguments are built before the restore so they still hold the value
                ' being discarded.
                Dim args As New PropertyValueChangedEventArgs(Me, m_Value, m_OldValue)
                m_Value = m_OldValue
                OnValueChanged(args)
            Else
                m_Value = m_OldValue
            End If
        End Sub

        Public Overrides Function HasChanged() As Boolean
            ' Object.Equals treats two Nothing values as equal, but Nothing and an empty string as
            ' different.
            Return Not Object.Equals(m_Value, m_OldValue)
        End Function

        Protected Overrides Function GetValue() As Object
            Return m_Value
        End Function

        Protected Overrides Sub SetValue(ByVal value As Object)
            If Me.IsReadOnly Then
                Throw New InvalidOperationException(String.Format("The property ""{0}"" of the object ""{1}"" is readonly.", Me.Name, Me.Owner.GetType()))
            End If

            ' Setting the value it already holds changes nothing and raises no event.
            If m_Value <> value Then
                Dim args As New PropertyValueChangedEventArgs(Me, m_Value, value)
                m_Value = CStr(value)
                OnValueChanged(args)
            End If
        End Sub

        Public Overrides Sub FastSetValue(value As Object)
            ' Unlike SetValue, this skips the read-only check and the equality test, so it raises
            ' the event even when the value is unchanged.
            Dim args As New PropertyValueChangedEventArgs(Me, m_Value, value)
            m_Value = CStr(value)
            OnValueChanged(args)
        End Sub

    End Class

End Namespace
