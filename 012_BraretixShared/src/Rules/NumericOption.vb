' Double-valued rule option with minimum and maximum limits and change tracking. Values come from
' XML attributes or from setters. Save commits the current value as the baseline, Cancel reverts
' to it, and HasChanged compares the two. SetValue and FastSetValue update the value and raise
' ValueChanged.
Imports System
Imports System.Globalization
Imports System.Xml
Imports Braretix.Shared.Properties
Imports Braretix.Shared.Xml

Namespace Rules

Public Class NumericOption
    Inherits RuleOption
    Implements ILimitedValue

#Region " Private members "

    Private m_Value As Double
    Private m_OldValue As Double

    ''' <summary>
    ''' With no limits given, the full Double range is allowed. The limits are exposed through
    ''' ILimitedValue, and SetValue in this class does not consult them.
    ''' </summary>
    Private m_MinimumValue As Double = Double.MinValue
    Private m_MaximumValue As Double = Double.MaxValue

#End Region

#Region " Properties "

    Public Overloads Property Value As Double
        Get
            Return CDbl(MyBase.Value)
        End Get
        Set(value As Double)
            MyBase.Value = value
        End Set
    End Property

    Public Overrides ReadOnly Property ValueType As System.Type
        Get
            Return GetType(Double)
        End Get
    End Property

    Public Property MinimumValue As Double Implements ILimitedValue.MinimumValue
        Get
            Return m_MinimumValue
        End Get
        Set(value As Double)
            m_MinimumValue = value
        End Set
    End Property

    Public Property MaximumValue As Double Implements ILimitedValue.MaximumValue
        Get
            Return m_MaximumValue
        End Get
        Set(value As Double)
            m_MaximumValue = value
        End Set
    End Property

#End Region

#Region " Constructors "

    Public Sub New(owner As Object, name As String)
        MyBase.new(owner, name)
    End Sub

    Public Sub New(owner As Object, xmlNode As XmlNode)
        MyBase.new(owner, xmlNode)
        ' All three attributes are parsed with invariant culture, so "0.5" means one half whatever
        ' the machine's locale. A missing defaultValue gives 0.
        m_Value = Convert.ToDouble(XmlTools.GetAttributeValue("defaultValue", xmlNode, "0"), System.Globalization.CultureInfo.InvariantCulture)
        m_MinimumValue = Convert.ToDouble(XmlTools.GetAttributeValue("min", xmlNode, Double.MinValue.ToString(System.Globalization.CultureInfo.InvariantCulture)), System.Globalization.CultureInfo.InvariantCulture)
        m_MaximumValue = Convert.ToDouble(XmlTools.GetAttributeValue("max", xmlNode, Double.MaxValue.ToString(System.Globalization.CultureInfo.InvariantCulture)), System.Globalization.CultureInfo.InvariantCulture)
        ' Starting with the baseline equal to the loaded value means HasChanged is False until
        ' something assigns a new value.
        m_OldValue = m_Value
    End Sub

#End Region

    Public Overrides Sub Save(force As Boolean)
        m_OldValue = m_Value
    End Sub

    Public Overrides Sub Cancel()
        If HasChanged() Then
            ' The args are built before reverting, so they report the discarded value as old and
            ' the restored baseline as new.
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
            ' The comparison is late-bound against the Object argument, and an equal value raises
            ' no event.
            If m_Value <> value Then
                Dim e As New PropertyValueChangedEventArgs(Me, m_Value, value)
                m_Value = CDbl(value)
                OnValueChanged(e)
            End If
        End If
    End Sub

    Public Overrides Sub FastSetValue(value As Object)
        ' Skips the read-only check and the equality test, so ValueChanged is raised on every
        ' call.
        Dim e As New PropertyValueChangedEventArgs(Me, m_Value, value)
        m_Value = CDbl(value)
        OnValueChanged(e)
    End Sub

End Class

End Namespace
