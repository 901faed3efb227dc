' Represents one member of a custom enumeration that covers a numeric range and carries a display
' text. Its three values are given directly or read from an XML node in either a legacy element
' layout or an attribute layout. Each setter raises PropertyChanged with old and new values, but
' only when the value actually changes. ContainsValue decides membership, while Clone and
' GetTextValueRange produce a copy and a readable description.
Imports System.Globalization
Imports System.Xml
Imports Braretix.Shared
Imports Braretix.Shared.ObjectWrite
Imports Braretix.Shared.ObjectRead
Imports System.ComponentModel
Imports System.Xml.Schema

Namespace CustomEnumerations

    ''' <summary>
    ''' Defines a member for a programatic enumeration (non-bacnet).
    ''' </summary>
    Public Class RangeEnumerationMember

        Implements IEnumerationMember
        Implements INotifyPropertyChanged
        Implements ICloneable
        Implements IWritableObject
        Implements IReadableObject


#Region " Private member declarations "

        ''' <summary>
        ''' Text shown for values that fall inside the range.
        ''' </summary>
        Private m_TextValue As String
        Private m_StartValue As Double
        Private m_EndValue As Double

#End Region


#Region " Properties "

        Public Property TextValue As String Implements IEnumerationMember.TextValue
            Get
                Return m_TextValue
            End Get
            Set(ByVal value As String)
                Dim oldValue As String = m_TextValue
                ' Visual Basic's <> on strings treats Nothing and "" as equal, so switching
                ' between them raises no event.
                If oldValue <> value Then
                    m_TextValue = value
                    NotifyPropertyChanged("TextValue", oldValue, value)
                End If
            End Set
        End Property

        Public Property StartValue As Double
            Get
                Return m_StartValue
            End Get
            Set(ByVal value As Double)
                Dim oldValue As Double = m_StartValue
                If oldValue <> value Then
                    m_StartValue = value
                    NotifyPropertyChanged("StartValue", oldValue, value)
                End If
            End Set
        End Property
        Public Property EndValue As Double
            Get
                Return m_EndValue
            End Get
            Set(ByVal value As Double)
                Dim oldValue As Double = m_EndValue
                If oldValue <> value Then
                    m_EndValue = value
                    NotifyPropertyChanged("EndValue", oldValue, value)
                End If
            End Set
        End Property

#End Region


#Region " Events "

        Public Event PropertyChanged(ByVal sender As Object, ByVal e As PropertyChangedEventArgs) Implements INotifyPropertyChanged.PropertyChanged

#End Region


#Region " Constructors "

        ''' <summary>
        ''' Defaults to empty text and a zero-width range at 0, which ContainsValue treats as
        ''' matching only 0.
        ''' </summary>
        Public Sub New()
            Me.New(String.Empty, 0, 0)
        End Sub
        Public Sub New( _
         ByVal textValue As String, _
         ByVal startValue As Double, _
         ByVal endValue As Double _
        )
            m_TextValue = textValue
            m_StartValue = startValue
            m_EndValue = endValue
        End Sub
        Public Sub New(ByVal node As XmlNode, ByVal useLegacyStructure As Boolean)
            ' The legacy layout reads the child elements Text, Start and End, and the other layout
            ' reads the attributes text, start and end. Missing values fall back to empty text and
            ' 0.
            If useLegacyStructure Then
                m_TextValue = Xml.XmlTools.GetElementValue("Text", node, String.Empty)
                ' Invariant culture makes "10.5" parse the same way under any machine locale.
                m_StartValue = Convert.ToDouble(Xml.XmlTools.GetElementValue("Start", node, 0), CultureInfo.InvariantCulture)
                m_EndValue = Convert.ToDouble(Xml.XmlTools.GetElementValue("End", node, 0), CultureInfo.InvariantCulture)
            Else
                m_TextValue = Xml.XmlTools.GetAttributeValue("text", node, String.Empty)
                m_StartValue = Convert.ToDouble(Xml.XmlTools.GetAttributeValue("start", node, 0), CultureInfo.InvariantCulture)
                m_EndValue = Convert.ToDouble(Xml.XmlTools.GetAttributeValue("end", node, 0), CultureInfo.InvariantCulture)
            End If
        End Sub


#End Region


#Region " Methods "

        Public Sub NotifyPropertyChanged(ByVal propertyName As String, ByVal oldValue As Object, ByVal newValue As Object)
            ' Old and new values travel with the event, so listeners can tell what changed and not
            ' just which property.
            OnPropertyChanged(New PropertyChangedEventArgs(Me, propertyName, oldValue, newValue))
        End Sub


#Region " Event Raising methods "

        Protected Overridable Sub OnPropertyChanged(ByVal e As PropertyChangedEventArgs)
            RaiseEvent PropertyChanged(Me, e)
        End Sub

#End Region


        Public Function ContainsValue(ByVal value As Double) As Boolean Implements IEnumerationMember.ContainsValue

            ' A zero-width range is a single exact value: start 3 and end 3 match only 3.
            If m_StartValue = m_EndValue Then
                Return value = m_StartValue
            Else
                ' Otherwise the range is half-open and independent of order: start 10 and end 5
                ' accept 5 and 7.5 but not 10.
                Return value >= Math.Min(m_StartValue, m_EndValue) AndAlso value < Math.Max(m_StartValue, m_EndValue)
            End If

        End Function

        Public Function Clone() As RangeEnumerationMember
            ' Builds a new member from the three values; PropertyChanged subscribers of the
            ' original are not carried over.
            Return New RangeEnumerationMember(TextValue, StartValue, EndValue)
        End Function
        Private Function System_ICloneable_Clone() As Object Implements System.ICloneable.Clone
            Return Clone()
        End Function

        ''' <summary>
        ''' Returns a text representation of the actual range (i.e.: &gt;= 5 and &lt; 10.5)
        ''' </summary>
        Public Function GetTextValueRange() As String Implements IEnumerationMember.GetTextValueRange
            ' Prints start and end in stored order, using the current culture's number format.
            Return String.Format(">= {0} and < {1}", StartValue, EndValue)
        End Function


#End Region

    End Class

End Namespace
