' Represents one enumeration member that maps exactly one number to a text. It can be built from
' values, read from either of two XML layouts, or cloned. Its setters raise PropertyChanged only
' when a value actually differs, and an enumeration uses ContainsValue to decide whether this
' member matches a number.
Imports System.Globalization
Imports System.Xml
Imports Braretix
Imports Braretix.Shared
Imports Braretix.Shared.ObjectRead
Imports Braretix.Shared.ObjectWrite
Imports Braretix.Shared.Xml

Namespace CustomEnumerations
    Public Class FixedValueEnumerationMember
        Implements IEnumerationMember
        Implements INotifyPropertyChanged
        Implements ICloneable
        Implements IWritableObject
        Implements IReadableObject

#Region " Fields "

        Private m_TextValue As String

        ''' <summary>
        ''' Valeur nominale de la proprit (un graduateur est strictement gal  une valeur particulire)
        ''' </summary>
        Private m_NumericValue As Double

#End Region


#Region " Properties "

        Public Property TextValue() As String Implements IEnumerationMember.TextValue
            Get
                Return m_TextValue
            End Get
            Set(ByVal value As String)
                Dim previousValue As String = m_TextValue
                If previousValue <> value Then
                    m_TextValue = value
                    NotifyPropertyChanged("TextValue", previousValue, value)
                End If
            End Set
        End Property


        Public Property NumericValue() As Double
            Get
                Return Me.m_NumericValue
            End Get
            Set(ByVal value As Double)
                Dim previousValue As Double = Me.m_NumericValue
                ' For doubles, NaN <> NaN is True, so assigning NaN over NaN raises the event
                ' every time.
                If previousValue <> value Then
                    Me.m_NumericValue = value
                    Me.NotifyPropertyChanged("NumericValue", previousValue, value)
                End If
            End Set
        End Property

#End Region


#Region " Constructors "

        Public Sub New()
            Me.New(String.Empty, 0)
        End Sub


        Public Sub New(ByVal textValue As String, ByVal numericValue As Double)
            m_TextValue = textValue
            m_NumericValue = numericValue
        End Sub


        ''' <summary>
        ''' The legacy layout reads Text and Value child elements, and the newer one reads text and
        ''' value attributes. A missing value becomes 0, and numbers are parsed in invariant
        ''' culture, so the decimal separator must be ".".
        ''' </summary>
        Public Sub New(ByVal node As XmlNode, ByVal useLegacyStructure As Boolean)
            If useLegacyStructure Then
                m_TextValue = XmlTools.GetElementValue("Text", node, String.Empty)
                m_NumericValue = Convert.ToDouble(XmlTools.GetElementValue("Value", node, 0), CultureInfo.InvariantCulture)
            Else
                m_TextValue = XmlTools.GetAttributeValue("text", node, String.Empty)
                m_NumericValue = Convert.ToDouble(XmlTools.GetAttributeValue("value", node, 0), CultureInfo.InvariantCulture)
            End If
        End Sub


#Region " Methods "

        Public Sub NotifyPropertyChanged(ByVal propertyName As String, ByVal oldValue As Object, ByVal newValue As Object)
            Me.OnPropertyChanged(New PropertyChangedEventArgs(Me, propertyName, oldValue, newValue))
        End Sub
        Protected Overridable Sub OnPropertyChanged(ByVal e As PropertyChangedEventArgs)
            RaiseEvent PropertyChanged(Me, e)
        End Sub


        Public Function ContainsValue(ByVal value As Double) As Boolean Implements IEnumerationMember.ContainsValue
            ' Comparison is exact, so 0.1 + 0.2 does not match a stored 0.3, and NaN never
            ' matches.
            Return value = Me.m_NumericValue
        End Function


        ''' <summary>
        ''' Only the text and the number are copied; PropertyChanged subscribers are not.
        ''' </summary>
        Public Function Clone() As FixedValueEnumerationMember
            Return New FixedValueEnumerationMember(Me.TextValue, Me.NumericValue)
        End Function
        Private Function Clone1() As Object Implements ICloneable.Clone
            Return Me.Clone()
        End Function


        Public Function GetTextValueRange() As String Implements IEnumerationMember.GetTextValueRange
            ' Uses the current culture, so 2.5 shows as "2,5" under French settings, unlike the
            ' invariant-culture XML output.
            Return Me.NumericValue.ToString()
        End Function

#End Region

#End Region

#Region " Interface "

        Public Event PropertyChanged As INotifyPropertyChanged.PropertyChangedEventHandler Implements INotifyPropertyChanged.PropertyChanged

#End Region

    End Class
End Namespace
