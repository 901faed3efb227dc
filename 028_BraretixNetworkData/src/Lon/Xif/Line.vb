' Base class for one line of a definition. It holds an array of Field objects indexed by the
' integer values of the enum stored in Type. WriteXml, ReadXml and Copy walk every member of that
' enum and forward to the matching Field. For this to work, Type and m_Field must both be set, and
' every enum value must be a valid array position. The CommandingAction event fires before a line
' is written or rendered, so listeners can act first, and a customized line carries replacement
' text in CustomizedLineData.
Imports System.Xml

Namespace Lon.Xif
    Public MustInherit Class Line


        Public Property Enabled As Boolean = True


        Public Property Customized As Boolean = False


        Public Property CustomizedLineData As String

        Public Sub New(value As DisplayNameAttribute)
            Me.Attribute = value
            InitializeType()
        End Sub

        Protected MustOverride Sub InitializeType()

        Public Event CommandingAction(ByVal sender As Object, ByVal e As EventArgs)

        ''' <summary>
        ''' The base version only raises CommandingAction and returns an empty string.
        ''' </summary>
        Public Overridable Function GetLine() As String
            RaiseEvent CommandingAction(Me, Nothing)
            Return ""
        End Function

        Public Overridable Sub PutLine(ByVal value As String)
        End Sub

        ''' <summary>
        ''' Once Customized is set, Lines.GetLineDefinition outputs CustomizedLineData instead of
        ''' calling GetLine; nothing here clears the flag again.
        ''' </summary>
        Public Sub SetCustomInfo(ByVal data As String)
            Customized = True
            CustomizedLineData = data
        End Sub

        Public Overridable Sub WriteXml(ByVal writer As XmlWriter)
            If Not Enabled Then Exit Sub
            OnCommandingAction()
            ' Each enum member is converted to Int32 to pick its field; for example, a member with
            ' value 2 writes m_Field(2). Disabled fields skip themselves inside Field.WriteXml.
            For Each item As [Enum] In [Enum].GetValues(Type)
                Me.Field(Convert.ToInt32(item)).WriteXml(writer)
            Next
        End Sub

        ''' <summary>
        ''' Reading does not look at the line's Enabled flag, so every field is offered the element.
        ''' </summary>
        Public Overridable Sub ReadXml(ByVal value As System.Xml.XmlElement)
            For Each item As [Enum] In [Enum].GetValues(Type)
                Me.Field(Convert.ToInt32(item)).ReadXml(value)
            Next
        End Sub

        Protected Sub OnCommandingAction()
            RaiseEvent CommandingAction(Me, Nothing)
        End Sub

        Public Overridable Sub Copy(ByVal value As Line)
            Dim iFld As Integer
            ' _Type is the backing field of Type, and value must hold a Field at every index this
            ' line's enum yields.
            For Each fld As [Enum] In [Enum].GetValues(_Type)
                iFld = Convert.ToInt32(fld)
                Me.Field(iFld).Copy(value.Field(iFld))
            Next
        End Sub

        Protected m_Field As Field()

        ''' <summary>
        ''' Each index is a raw m_Field position, so an out-of-range index raises
        ''' IndexOutOfRangeException.
        ''' </summary>
        Public Sub SetFieldsAvailabilities(indexes As Integer(), value As Boolean)
            For Each index As Integer In indexes
                Me.Field(index).Enabled = value
            Next

        End Sub

        Public Property Attribute As DisplayNameAttribute

        Public Property Type As Type

        ''' <summary>
        ''' Field (the default property) and Item return the same array element; only Field can
        ''' replace it.
        ''' </summary>
        Default Public Property Field(ByVal index As Integer) As Field
            Get
                Return m_Field(index)
            End Get
            Set(value As Field)
                m_Field(index) = value
            End Set
        End Property

        Public ReadOnly Property Item(ByVal index As Integer) As Field
            Get
                Return m_Field(index)
            End Get
        End Property

        ''' <summary>
        ''' The value of the field at index.
        ''' </summary>
        Public Property Value(ByVal index As Integer) As Object
            Get
                Return m_Field(index).Value
            End Get
            Set(value As Object)
                m_Field(index).Value = value
            End Set
        End Property

        Public ReadOnly Property Fields() As Field()
            Get
                Return m_Field
            End Get
        End Property

    End Class
End Namespace
