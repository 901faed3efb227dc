' Base class for one named value inside a Line. The DisplayNameAttribute given to the constructor
' supplies the name, and subclasses supply type setup (InitializeType), text parsing (SetValue)
' and checking (Validate). WriteXml and ReadXml map the value to a single XML attribute, named by
' the attribute's Owner when it is set and by Name otherwise. Fields whose attribute is a constant
' kind are never written, read or copied. Within this class, Enabled is checked only by WriteXml.
Imports System.Xml
Namespace Lon.Xif
    Public MustInherit Class Field

        Public Property Enabled As Boolean = True

        Private m_LastError As String

        Public Property LastError As String
            Get
                Return m_LastError
            End Get
            Protected Set(value As String)
                m_LastError = value
            End Set
        End Property

        Public Property Constant As Boolean = False

        Public Overridable Property DefaultValue As Object

        Public Overridable Property Value As Object

        ''' <summary>
        ''' Attribute and Name are assigned before InitializeType runs, so an override can rely on
        ''' both being set.
        ''' </summary>
        Public Sub New(value As DisplayNameAttribute)
            Me.Attribute = value
            Me.Name = value.DisplayName
            InitializeType()
        End Sub

        Protected MustOverride Sub InitializeType()

        Public MustOverride Function Validate() As Boolean
        Public MustOverride Sub SetValue(value As String)


        ''' <summary>
        ''' Both formatters call Value.ToString, so Value must not be Nothing when they or WriteXml
        ''' run; a Nothing value raises NullReferenceException.
        ''' </summary>
        Public Overridable Function GetDefinitionValue() As String
            Return Value.ToString()
        End Function

        Public Overridable Function GetNumericValue() As String
            Return Value.ToString
        End Function

        Public Overridable Sub WriteXml(ByVal writer As XmlWriter)
            If Not Enabled Then Exit Sub
            ' Select Case True takes the first TypeOf test that holds, and the two empty branches
            ' make constant fields write nothing.
            Select Case True
                Case TypeOf Attribute Is ConstantStringValueAttribute
                Case TypeOf Attribute Is ConstantValueAttribute
                Case Else
                    If Attribute.Owner IsNot Nothing Then
                        Tools.WriteXmlAttribute(writer, Attribute.Owner.ToString(), Me.GetNumericValue())
                    Else
                        Tools.WriteXmlAttribute(writer, Name, Me.GetNumericValue())
                    End If

            End Select

        End Sub

        Public Overridable Sub ReadXml(ByVal value As System.Xml.XmlElement)
            Select Case True
                Case TypeOf Attribute Is ConstantStringValueAttribute
                Case TypeOf Attribute Is ConstantValueAttribute
                Case Else
                    If Attribute.Owner IsNot Nothing Then
                        ' The field's own current text is passed as the fallback, and the result
                        ' always goes through SetValue, so parsing follows the subclass's rules.
                        SetValue(Tools.ReadXmlAttribute(value, Attribute.Owner.ToString(), GetNumericValue()))
                    Else
                        SetValue(Tools.ReadXmlAttribute(value, Name, GetNumericValue()))
                    End If

            End Select

        End Sub

        Public Overridable Sub Copy(value As Field)
            Select Case True
                Case TypeOf Attribute Is ConstantStringValueAttribute
                Case TypeOf Attribute Is ConstantValueAttribute
                Case Else

                    ' Only Value is transferred; Enabled, Constant and DefaultValue stay as they
                    ' were on this field.
                    Me.Value = value.Value
            End Select

        End Sub

        Public Property Attribute As DisplayNameAttribute

        Public Property Type As Type

        Public Property Name As String
    End Class
End Namespace
