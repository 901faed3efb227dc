' Represents one group of snippets in a toolbox, together with its serializable list type.
' AddSnipet makes this group the snippet's Parent. Each IGenerator step (directory structure,
' project info, toolbox XML, resx entries and resource designer code) calls the same step on every
' snippet in list order. Around those results the group adds its own directory, XML elements or
' code region. The IGenerator members are private, so they are reached only through the interface.
Imports System.Xml
Imports System.IO
Imports System.Runtime.Serialization
Imports Braretix.Gpl.ToolboxBuilder.ClassLoader.Model
Imports Braretix.Gpl.Text
Imports System.ComponentModel
Imports System.Text.RegularExpressions
Imports Braretix.Shared.Serialization

Namespace Model

    ''' <summary>
    ''' Container class, that represent the groups in a "toolbox"
    ''' </summary>
    <Serializable()> _
    Public Class Container
        Inherits ProgramaticObject
        Implements IGenerator

#Region " Properties "

        ''' <summary>
        ''' Stored under the element name "Snippets".
        ''' </summary>
        <XmlElementName("Snippets")> _
        Private m_Snipets As SnippetCollection

#Region " Properties "

        <Browsable(False)> _
        Public Property Snipets() As SnippetCollection
            Get
                Return m_Snipets
            End Get
            Set(ByVal Value As SnippetCollection)
                m_Snipets = Value
            End Set
        End Property

#End Region

#Region " Toolbox Information "

        <Category("General"), DisplayName("Name"), Description("The name of the group in the toolbox explorer bar " & _
            " (required field)")> _
        Public Overrides Property ProgramaticName() As String
            Get
                Return MyBase.ProgramaticName
            End Get
            Set(ByVal Value As String)
                ' The name becomes a directory name in GenerateStructure and the name attribute of
                ' the Group element in the toolbox XML.
                MyBase.ProgramaticName = Value
            End Set
        End Property


        <Category("General"), DisplayName("Description"), Description("Give a description to your group")> _
        Public Overrides Property Description() As String
            Get
                Return MyBase.Description
            End Get
            Set(ByVal Value As String)
                MyBase.Description = Value
            End Set
        End Property

#End Region

#End Region

        Public Sub New()
            ' Leaves m_Snipets as Nothing; only the constructor that takes a name creates the
            ' list.
            MyBase.New()
        End Sub


        Public Sub New(ByVal info As SerializationInfo, ByVal context As StreamingContext)
            ' Deserialization constructor; it passes the data on to ProgramaticObject.
            MyBase.New(info, context)
        End Sub

        Public Sub New(ByVal programaticName As String)
            MyBase.New()
            Me.ProgramaticName = programaticName
            Me.Description = "New Group"
            m_Snipets = New SnippetCollection()
        End Sub


        Public Sub AddSnipet(ByVal snipet As Snippet)
            If snipet IsNot Nothing Then
                ' Parent is set before the snippet is added. Component's duplicate messages read
                ' Parent.ProgramaticName.
                snipet.Parent = Me
                m_Snipets.Add(snipet)
            End If
        End Sub


        Public Sub RemoveSnipet(ByVal snippet As Snippet)
            ' Ignores Nothing and snippets from other groups, and leaves Parent unchanged.
            If snippet IsNot Nothing AndAlso m_Snipets.Contains(snippet) Then m_Snipets.Remove(snippet)
        End Sub


        Protected Overrides Sub OnPropertyChanged(ByVal e As System.ComponentModel.PropertyChangedEventArgs)
            MyBase.OnPropertyChanged(e)
        End Sub


        Protected Overrides Sub ValidateValue(ByVal value As String)
            MyBase.ValidateValue(value)

            'check and raise error if invalid char in name
            Dim invalidCharPosition As Integer = value.IndexOfAny(Path.GetInvalidPathChars)
            If invalidCharPosition >= 0 Then
                Throw New ArgumentException("Group name should not contain character '" & value(invalidCharPosition) & "'")
            End If
        End Sub

#Region " IGenerator methods "

        Private Sub GenerateStructure(ByVal builder As Builder, ByVal path As String) Implements IGenerator.GenerateStructure
            ' CreateDirectory returns the existing directory if there is one. Each snippet then
            ' builds its own structure inside it.
            Dim gd As DirectoryInfo = IO.Directory.CreateDirectory(IO.Path.Combine(path, Me.ProgramaticName))
            Dim snip As Snippet
            For Each snip In Me.m_Snipets
                DirectCast(snip, IGenerator).GenerateStructure(builder, gd.FullName)
            Next
        End Sub


        Private Sub WriteProjectInfo(ByVal node As XmlNode) Implements IGenerator.WriteProjectInfo
            Dim snip As Snippet
            For Each snip In Me.m_Snipets
                DirectCast(snip, IGenerator).WriteProjectInfo(node)
            Next
        End Sub


        Private Sub WriteToolBox(ByVal componentNameSpace As String, ByVal componentAssemblyName As String, ByVal toolBox As XmlWriter) Implements IGenerator.WriteToolBox
            Dim snip As Snippet

            'Write info about group
            toolBox.WriteStartElement("Group")
            ' Produces <Group name="..."><Tools>, one entry per snippet, then </Tools></Group>.
            ' The two WriteEndElement calls below close Tools and then Group.
            toolBox.WriteAttributeString("name", Me.ProgramaticName)
            toolBox.WriteStartElement("Tools")
            For Each snip In Me.m_Snipets
                DirectCast(snip, IGenerator).WriteToolBox(componentNameSpace, componentAssemblyName, toolBox)
            Next

            'Close group tools
            toolBox.WriteEndElement()

            'Close group
            toolBox.WriteEndElement()
        End Sub


        Private Sub UpdateResXFile(ByVal node As XmlNode) Implements IGenerator.UpdateResXFile
            Dim snip As Snippet
            For Each snip In Me.m_Snipets
                DirectCast(snip, IGenerator).UpdateResXFile(node)
            Next
        End Sub


        Private Function GetResourceDesigner() As String Implements IGenerator.GetResourceDesigner
            Dim g As IGenerator
            Dim resDesigner As String = String.Empty
            For Each s As Snippet In m_Snipets
                g = DirectCast(s, IGenerator)
                ' Each snippet's text is preceded by a line break, so any snippet at all makes the
                ' result non-empty, even if every snippet returns empty text.
                resDesigner &= vbNewLine & g.GetResourceDesigner
            Next
            If Not String.IsNullOrEmpty(resDesigner) Then
                ' The region is named after the group's Description, not its ProgramaticName. A
                ' group with no snippets returns empty text and no region.
                resDesigner = vbNewLine & "#region """ & Me.Description & """" & resDesigner
                resDesigner &= "#end region" & vbNewLine
            End If
            Return resDesigner
        End Function

#End Region

    End Class

    ''' <summary>
    ''' The group list held by Component. The serialization constructor passes the data on to
    ''' PowerList.
    ''' </summary>
    <Serializable()> Public Class ContainerCollection
        Inherits Braretix.Shared.Collections.PowerList(Of Container)

        Public Sub New()
            MyBase.New()
        End Sub

        Public Sub New(ByVal info As SerializationInfo, ByVal context As StreamingContext)
            MyBase.New(info, context)
        End Sub

    End Class

End Namespace
