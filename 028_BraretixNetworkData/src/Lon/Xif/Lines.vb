' Holds the lines of a definition, one Line per member of the enum passed as Type, kept in an
' array indexed by each member's integer value. The constructor builds each line from the
' DisplayNameAttribute on its enum member and picks the Line subclass by attribute kind.
' GetLineDefinition joins the lines into text, and WriteXml and ReadXml forward to each line or
' wrap each enabled line in an indexed element. Copy and the availability setters forward to lines
' by index. Because enum values serve directly as array positions, they must run from zero without
' gaps.
Imports System.Xml

Namespace Lon.Xif
    Public Class Lines

        Private m_Line As Line()

        ''' <summary>
        ''' Type is set through its backing field before InitializeLines runs, because that method
        ''' reads it.
        ''' </summary>
        Public Sub New(ByVal typeValue As Type)
            _Type = typeValue
            InitializeLines()
        End Sub

        Private Sub InitializeLines()
            ' Without a type, no array is created and m_Line stays Nothing.
            If Me.Type Is Nothing Then Exit Sub

            ' One slot per enum member: an enum with values 0, 1 and 2 gives ReDim m_Line(2),
            ' which is three slots.
            ReDim m_Line([Enum].GetValues(Me.Type).Length - 1)
            Dim attribut As DisplayNameAttribute
            For Each lineEnum As [Enum] In [Enum].GetValues(Me.Type)
                attribut = Tools.GetEnumMemberAttribute(Of DisplayNameAttribute)(lineEnum)
                ' Select Case True takes the first TypeOf test that holds, so an attribute passing
                ' several tests gets the class of the earliest one. An attribute matching none
                ' leaves its slot Nothing.
                Select Case True
                    Case TypeOf attribut Is ConstantStringValueAttribute
                        Me.Line(Convert.ToInt32(lineEnum)) = New LineConstant(CType(attribut, ConstantStringValueAttribute))
                    Case TypeOf attribut Is StringValueAttribute
                        Me.Line(Convert.ToInt32(lineEnum)) = New LineString(CType(attribut, StringValueAttribute))
                    Case TypeOf attribut Is DateTypeWithFormatAttribute
                        Me.Line(Convert.ToInt32(lineEnum)) = New LineDateType(CType(attribut, DateTypeWithFormatAttribute))
                    Case TypeOf attribut Is LinkTypeSelfDocAttribute
                        Me.Line(Convert.ToInt32(lineEnum)) = New LineTypeSelfDoc(CType(attribut, LinkTypeSelfDocAttribute))
                    Case TypeOf attribut Is LinkTypeAttribute
                        Me.Line(Convert.ToInt32(lineEnum)) = New LineType(CType(attribut, LinkTypeAttribute))
                End Select
            Next

        End Sub

        Public Function GetLineDefinition() As String
            Dim result As String = String.Empty
            For Each lineEnum As [Enum] In [Enum].GetValues(Me.Type)
                ' Every line, including the last, is followed by Environment.NewLine, so three
                ' lines give three terminated rows.
                If Me.Line(Convert.ToInt32(lineEnum)).Customized Then
                    result &= String.Format("{0}{1}", Me.Line(Convert.ToInt32(lineEnum)).CustomizedLineData, Environment.NewLine)
                Else
                    result &= String.Format("{0}{1}", Me.Line(Convert.ToInt32(lineEnum)).GetLine(), Environment.NewLine)
                End If
            Next
            Return result
        End Function

        Public Sub WriteXml(ByVal writer As XmlWriter)
            For Each item As [Enum] In [Enum].GetValues(Me.Type)
                Me.Line(Convert.ToInt32(item)).WriteXml(writer)
            Next
        End Sub

        Public Sub WriteXml(ByVal writer As XmlWriter, groupName As String, itemName As String)
            writer.WriteStartElement(groupName)
            ' Enum members convert to Integer here, and that number serves both as the array index
            ' and as the written index attribute.
            For Each item As Integer In [Enum].GetValues(Me.Type)
                If Not Me.Line(item).Enabled Then Continue For

                ' Each enabled line becomes one itemName element with an index attribute holding
                ' its position, followed by its field attributes. Disabled lines leave no element,
                ' but the groupName wrapper is written even when every line is disabled.
                writer.WriteStartElement(itemName)
                Tools.WriteXmlAttribute(writer, "index", item)
                Me.Line(item).WriteXml(writer)
                writer.WriteEndElement()
            Next
            writer.WriteEndElement()
        End Sub

        Public Sub ReadXml(ByVal value As System.Xml.XmlElement)
            For Each item As [Enum] In [Enum].GetValues(Me.Type)
                Me.Line(Convert.ToInt32(item)).ReadXml(value)
            Next
        End Sub

        Public Sub ReadXml(ByVal value As System.Xml.XmlElement, groupName As String, itemName As String)
            Dim index As Integer
            ' The XPath is relative to value, so it matches itemName children of groupName
            ' children of that element.
            For Each item As XmlElement In value.SelectNodes(String.Format("{0}/{1}", groupName, itemName))
                ' -1 is passed as the fallback, and only items whose index is zero or more are
                ' read into a line.
                index = Tools.ReadXmlAttribute(item, "index", -1)
                If index >= 0 Then Me.Line(index).ReadXml(item)
            Next
        End Sub

        ''' <summary>
        ''' Replaces the whole Line object at that position, unlike Copy, which only moves field
        ''' values into the existing lines.
        ''' </summary>
        Public Sub ResetFields(value As Integer, lineValue As Line)
            Me.Line(value) = lineValue
        End Sub

        ''' <summary>
        ''' Copies field values line by line into the existing Line objects, so value must have a
        ''' line at every index this object's enum yields.
        ''' </summary>
        Public Sub Copy(ByVal value As Lines)
            Dim iLine As Integer
            For Each lineEnum As [Enum] In [Enum].GetValues(Me.Type)
                iLine = Convert.ToInt32(lineEnum)
                Me.Line(iLine).Copy(value.Line(iLine))
            Next
        End Sub

        Public Sub SetFieldsAvailabilities(list As Dictionary(Of Integer, Integer()), value As Boolean)
            For Each index As Integer In list.Keys
                Me.Line(index).SetFieldsAvailabilities(list.Item(index), value)
            Next
        End Sub

        Public Sub SetLinesAvailabilities(indexes As Integer(), value As Boolean)
            For Each index As Integer In indexes
                Me.Line(index).Enabled = value
            Next

        End Sub

        Public Property Type As Type

        ''' <summary>
        ''' Line (the default property), Item and GetLine all return the same element; only Line can
        ''' replace it.
        ''' </summary>
        Default Public Property Line(ByVal index As Integer) As Line
            Get
                Return m_Line(index)
            End Get
            Set(value As Line)
                m_Line(index) = value
            End Set
        End Property

        Public ReadOnly Property Item(ByVal index As Integer) As Line
            Get
                Return m_Line(index)
            End Get
        End Property

        Public Function GetLine(ByVal index As Integer) As Line
            Return m_Line(index)
        End Function

        ''' <summary>
        ''' Returns the internal array itself rather than a copy, so changes made through it affect
        ''' this object.
        ''' </summary>
        Public ReadOnly Property AllLines() As Line()
            Get
                Return m_Line
            End Get
        End Property

    End Class
End Namespace
