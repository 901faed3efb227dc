' Builds the Visual Basic source of a composite or conditional block class from a drawing
' document, collecting it in one StringBuilder that WriteToFile saves. The constructor runs the
' generation steps in a fixed order: header, properties, constructors (whose CreateBlocks body
' walks the document's shapes), clone, then resources, block properties, enumerations, member
' variables and the footer. The shape walk fills shared state (variable names, limited-resource
' and parsed block properties, member declarations) that the later steps read, so that walk must
' run first. Sections found late are spliced into earlier regions at four recorded character
' positions, which InsertText keeps current.
Imports System.ComponentModel
Imports System.Drawing
Imports System.Globalization
Imports System.Reflection
Imports System.Text
Imports System.Text.RegularExpressions
Imports Braretix.Gpl.Model.Shapes
Imports Braretix.Gpl.Model.Shapes.Blocks
Imports Braretix.Gpl.Model.Configuration

Namespace CodeLibrary
''' <summary>
''' All generation happens in the constructor; afterwards only WriteToFile and the two read-only
''' properties are left to call.
''' </summary>
Public Class DrawingClassGenerator

    ''' <summary>
    ''' Describes one shared limited-resource property of the generated class: the resource type,
    ''' the index that tells it apart from other properties of that type, and the generated property
    ''' name.
    ''' </summary>
    Private Class LimitedPropertyInfo
        Public Name As String
        Public Type As Type
        Public Index As Integer
    End Class

    ''' <summary>
    ''' Settings parsed from a shape's Description by GetBlockProperty. GenerateBlockProperty turns
    ''' them into a public property of the generated class that is either linked straight to a
    ''' property of the inner shape or drives a condition in OnPropertyChanged.
    ''' </summary>
    Private Class BlockPropertyInfo

        Public Name As String
        Public Type As String
        Public Description As String
        Public Browsable As Boolean
        ''' <summary>
        ''' Holds the lowercased text direct or conditional, as stored by GetBlockProperty.
        ''' </summary>
        Public LinkType As String
        ''' <summary>
        ''' Name of the inner shape's property to link to; set only for direct links.
        ''' </summary>
        Public TargetName As String
        Public DefaultValue As String
        ''' <summary>
        ''' Generated statements for a conditional link, already indented; its &lt;varName&gt;
        ''' placeholder is replaced by the member variable that holds the inner shape.
        ''' </summary>
        Public Condition As String

        Public ReadOnly Property Conditional() As Boolean
            Get
                Return LinkType.ToLower() = "conditional"
            End Get
        End Property

        ''' <summary>
        ''' Parses a Type such as Enum:Mode(Off:0, On:1) into an enum name and a value-to-name map,
        ''' and caches the result. A Type that does not start with Enum:, or does not match the
        ''' pattern, yields Nothing; that outcome is not cached, so the parse runs again on each
        ''' call.
        ''' </summary>
        Public Function GetEnumInfo() As EnumInfo
            If m_EnumInfo IsNot Nothing Then
                Return m_EnumInfo
            End If

            If Not Me.Type.StartsWith("Enum:") Then
                Return Nothing
            End If

            ' The repeated member group leaves one capture per member in both MemberName and
            ' MemberValue, so captures at the same index belong together. Each member must end
            ' with a comma or the closing parenthesis.
            Dim pattern As String = "Enum:(?<EnumName>[^\(\s]+)\s*\("
            pattern += "(\s*(?<MemberName>[^\:\s]+)\s*\:\s*(?<MemberValue>\d+)\s*(,|\)))+"
            Dim match As Match = Regex.Match(Me.Type, pattern, RegexOptions.IgnoreCase)
            If Not match.Success Then
                Return Nothing
            End If

            m_EnumInfo = New EnumInfo()
            m_EnumInfo.EnumName = match.Groups("EnumName").Value
            ' Values become dictionary keys, so two members with the same number cannot both be
            ' added.
            For index As Integer = 0 To match.Groups("MemberName").Captures.Count - 1
                m_EnumInfo.EnumMembers.Add(CInt(match.Groups("MemberValue").Captures.Item(index).Value), _
                    match.Groups("MemberName").Captures.Item(index).Value)
            Next

            Return m_EnumInfo
        End Function

        Private m_EnumInfo As EnumInfo

    End Class

    ''' <summary>
    ''' An enum to declare in the generated class, keyed by numeric value so each value maps to one
    ''' member name.
    ''' </summary>
    Private Class EnumInfo

        Public EnumName As String
        Public EnumMembers As New Dictionary(Of Integer, String)
    End Class

    Public ReadOnly Property Document() As IDrawingDocument
        Get
            Return Me.m_Parameters.Document
        End Get
    End Property

    Public ReadOnly Property Parameters() As ClassGeneratorParameters
        Get
            Return Me.m_Parameters
        End Get
    End Property


#Region "Constructors"

    Public Sub New(ByVal parameters As ClassGeneratorParameters)
        m_Parameters = parameters

        ' Registering the document under Me lets its own shapes be added with Me.Shapes.Add and
        ' its exported ports be created on Me. Without this entry, GenerateAddShape and
        ' GenerateExportedPorts would find no variable name for it.
        If TypeOf (m_Parameters.Document) Is CompositeBlock Then
            m_ShapeVariableName.Add(m_Parameters.Document, "Me")
        End If

        ' The order matters. GenerateConstructors walks the shapes and fills the lists that
        ' GenerateResources, GenerateBlockProperties and GenerateMemberVariables read.
        ' GenerateBlockProperties queues the enums that GenerateEnumerations declares.
        Me.GenerateHeader()
        Me.GenerateProperties()
        Me.GenerateConstructors()
        Me.GenerateClone()
        Me.GenerateResources()
        Me.GenerateBlockProperties()
        Me.GenerateEnumerations()
        Me.GenerateMemberVariables()
        Me.GenerateFooter()
    End Sub


#End Region

#Region "Generation Methods"

    ''' <summary>
    ''' Replaces any existing file with the whole generated text.
    ''' </summary>
    Public Sub WriteToFile(ByVal fileName As String)
        My.Computer.FileSystem.WriteAllText(fileName, m_Output.ToString(), False)
    End Sub

    Private Sub GenerateHeader()
        m_Output.AppendLine("Imports System.ComponentModel")
        m_Output.AppendLine("Imports System.Drawing")
        m_Output.AppendLine("Imports Braretix.Gpl.Model.Shapes")
        m_Output.AppendLine("Imports Braretix.Gpl.Model.Shapes.Blocks")
        m_Output.AppendLine("")
        m_Output.AppendLine("Namespace " + m_Parameters.ClassNamespace)
        m_Output.AppendLine("")
        m_Output.AppendLine("    ''' <summary>")
        m_Output.AppendLine("    ''' Represents a " + m_Parameters.ClassName + " block.")
        m_Output.AppendLine("    ''' </summary>")
        m_Output.AppendLine("    ''' <remarks></remarks>")
        m_Output.AppendLine("    <Serializable()> _")
        ' The requirement attributes must sit between the Serializable attribute and the class
        ' line, because each line ends with a line continuation.
        Me.GenerateRequirements()

        m_Output.AppendLine("    Public Class " + m_Parameters.ClassName)
        ' A ConditionalBlock document keeps that base; any other document gets CompositeBlock.
        If TypeOf (m_Parameters.Document) Is ConditionalBlock Then
            m_Output.AppendLine("        Inherits ConditionalBlock")
        Else
            m_Output.AppendLine("        Inherits CompositeBlock")
        End If

        ' Marks the point just after the Inherits line. The Implements clause, the enum
        ' declarations and the member variables are later inserted here, in that order.
        m_InheritsEndPosition = m_Output.Length

        m_Output.AppendLine("")
    End Sub

    ''' <summary>
    ''' Copies the platform requirement attributes of each block type returned by GetShapesOfType
    ''' onto the generated class, inherited attributes included. Several blocks of one type each add
    ''' that type's attributes again.
    ''' </summary>
    Private Sub GenerateRequirements()
        Dim blocks As List(Of Shape) = m_Parameters.Document.GetShapesOfType(GetType(Block), True, False)
        For Each block As Block In blocks
            Dim requirements As Object() = block.GetType().GetCustomAttributes(GetType(PlatformRequirementAttribute), True)
            For Each requirement As PlatformRequirementAttribute In requirements
                If TypeOf (requirement) Is SinglePlatformRequirementAttribute Then
                    Me.GenerateSingleRequirementLine(CType(requirement, SinglePlatformRequirementAttribute))
                ElseIf TypeOf (requirement) Is GroupPlatformRequirementAttribute Then
                    Me.GenerateGroupRequirementLine(CType(requirement, GroupPlatformRequirementAttribute))
                End If
            Next
        Next
    End Sub

    Private Sub GenerateSingleRequirementLine(ByVal requirement As SinglePlatformRequirementAttribute)
        If (requirement.MinimumVersionSpecified) Then
            Me.m_Output.AppendLine(String.Format("    <SinglePlatformRequirement(""{0}"", ""{1}"")> _", requirement.RequirementName, requirement.MinimumVersion.ToString()))
        Else
            Me.m_Output.AppendLine(String.Format("    <SinglePlatformRequirement(""{0}"")> _", requirement.RequirementName))
        End If
    End Sub

    ''' <summary>
    ''' Writes one group attribute listing its single requirements as name;version or just name. For
    ''' a requirement A with a version and B without, the list becomes "A;version", "B" once the
    ''' trailing separator is trimmed.
    ''' </summary>
    Private Sub GenerateGroupRequirementLine(ByVal group As GroupPlatformRequirementAttribute)
        Dim requirements As String = String.Empty

        ' Entries in the group that are not single requirements add nothing to the list.
        For Each requirement As PlatformRequirementAttribute In group.Requirements
            Dim singleRequirement As SinglePlatformRequirementAttribute = TryCast(requirement, SinglePlatformRequirementAttribute)
            If singleRequirement IsNot Nothing Then
                If singleRequirement.MinimumVersionSpecified Then
                    requirements += String.Format("""{0};{1}"", ", singleRequirement.RequirementName, singleRequirement.MinimumVersion.ToString())
                Else
                    requirements += String.Format("""{0}"", ", singleRequirement.RequirementName)
                End If
            End If
        Next

        ' Each item was followed by a comma and a space; trimming removes the last pair. An empty
        ' group leaves an empty string.
        requirements = requirements.TrimEnd(" "c, ","c)

        Me.m_Output.AppendLine(String.Format("    <GroupPlatformRequirement(PlatformRequirementGroupType.{0}, {1})> _", group.GroupType.ToString(), requirements))
    End Sub

    ''' <summary>
    ''' Emits the fixed overrides whose values come straight from the parameters. ImageString is
    ''' written as a VB expression, the color as its ARGB integer so FromArgb restores it exactly,
    ''' and the category as a BlockCategory member name.
    ''' </summary>
    Private Sub GenerateProperties()
        m_Output.AppendLine("#Region ""Properties""")
        m_Output.AppendLine("")
        m_Output.AppendLine("        ''' <summary>")
        m_Output.AppendLine("        ''' Returns the programmatic name of the shape, defined by the shape itself.")
        m_Output.AppendLine("        ''' </summary>")
        m_Output.AppendLine("        ''' <value></value>")
        m_Output.AppendLine("        ''' <returns></returns>")
        m_Output.AppendLine("        ''' <remarks></remarks>")
        m_Output.AppendLine("        Public Overrides ReadOnly Property ProgrammaticName() As String")
        m_Output.AppendLine("            Get")
        m_Output.AppendLine("                Return """ + m_Parameters.ProgrammaticName + """")
        m_Output.AppendLine("            End Get")
        m_Output.AppendLine("        End Property")
        m_Output.AppendLine("")
        m_Output.AppendLine("        ''' <summary>")
        m_Output.AppendLine("        ''' Returns the image associated to the block type.")
        m_Output.AppendLine("        ''' </summary>")
        m_Output.AppendLine("        ''' <returns></returns>")
        m_Output.AppendLine("        ''' <remarks></remarks>")
        m_Output.AppendLine("        Protected Overrides Function InternalGetImage() As Image")
        m_Output.AppendLine("            Return " + m_Parameters.ImageString)
        m_Output.AppendLine("        End Function")
        m_Output.AppendLine("")
        m_Output.AppendLine("            ''' <summary>")
        m_Output.AppendLine("            ''' The color that is associated to the block.")
        m_Output.AppendLine("            ''' </summary>")
        m_Output.AppendLine("            ''' <value></value>")
        m_Output.AppendLine("            ''' <returns></returns>")
        m_Output.AppendLine("            ''' <remarks></remarks>")
        m_Output.AppendLine("        Public Overrides ReadOnly Property Color() As System.Drawing.Color")
        m_Output.AppendLine("            Get")
        m_Output.AppendLine("               Return Drawing.Color.FromArgb(" + m_Parameters.Color.ToArgb().ToString() + ")")
        m_Output.AppendLine("            End Get")
        m_Output.AppendLine("        End Property")
        m_Output.AppendLine("")
        m_Output.AppendLine("        ''' <summary>")
        m_Output.AppendLine("        ''' Returns the category associated to the block. The category")
        m_Output.AppendLine("        ''' is used to set the appearance of the block.")
        m_Output.AppendLine("        ''' </summary>")
        m_Output.AppendLine("        ''' <value></value>")
        m_Output.AppendLine("        ''' <returns></returns>")
        m_Output.AppendLine("        ''' <remarks></remarks>")
        m_Output.AppendLine("        Public Overrides ReadOnly Property Category() As BlockCategory")
        m_Output.AppendLine("            Get")
        m_Output.AppendLine("                Return BlockCategory." + m_Parameters.Category.ToString())
        m_Output.AppendLine("            End Get")
        m_Output.AppendLine("        End Property")
        m_Output.AppendLine("")

        ' CanExposeInternalView and ExtraInformation are overridden only when requested; otherwise
        ' the base class values apply.
        If m_Parameters.ExposeContent = True Then
            m_Output.AppendLine("        ''' <summary>")
            m_Output.AppendLine("        ''' Indicates to a graphical view whether the internal representation of the")
            m_Output.AppendLine("        ''' composite block can be exposed to a user.")
            m_Output.AppendLine("        ''' </summary>")
            m_Output.AppendLine("        ''' <value></value>")
            m_Output.AppendLine("        ''' <returns></returns>")
            m_Output.AppendLine("        ''' <remarks></remarks>")
            m_Output.AppendLine("        <Browsable(False)> _")
            m_Output.AppendLine("        Public Overrides ReadOnly Property CanExposeInternalView() As Boolean")
            m_Output.AppendLine("            Get")
            m_Output.AppendLine("                Return True")
            m_Output.AppendLine("            End Get")
            m_Output.AppendLine("        End Property")
            m_Output.AppendLine("")
        End If


        If String.IsNullOrEmpty(m_Parameters.ExtraInformation) = False Then
            m_Output.AppendLine("        ''' <summary>")
            m_Output.AppendLine("        ''' Returns a value that gives extra information about the block that can displayed on a graphical view.")
            m_Output.AppendLine("        ''' </summary>")
            m_Output.AppendLine("        ''' <value></value>")
            m_Output.AppendLine("        ''' <returns></returns>")
            m_Output.AppendLine("        ''' <remarks></remarks>")
            m_Output.AppendLine("        <Browsable(False)> _")
            m_Output.AppendLine("        Public Overrides ReadOnly Property ExtraInformation As String")
            m_Output.AppendLine("            Get")
            m_Output.AppendLine("                Return """ + m_Parameters.ExtraInformation + """")
            m_Output.AppendLine("            End Get")
            m_Output.AppendLine("        End Property")
            m_Output.AppendLine("")
        End If

        ' Marks the end of the Properties region body. GenerateResources and GenerateBlockProperty
        ' insert later properties here, ahead of #End Region.
        m_PropertiesEndPosition = m_Output.Length


        m_Output.AppendLine("#End Region")
        m_Output.AppendLine("")
        m_Output.AppendLine("")
    End Sub

    ''' <summary>
    ''' Emits both constructors, an empty CreateProperties that is filled later, and CreateBlocks,
    ''' whose body comes from walking the document. The default constructor builds the blocks before
    ''' setting port formats, so the exported outputs created there exist when formats are assigned
    ''' to them by name.
    ''' </summary>
    Private Sub GenerateConstructors()
        m_Output.AppendLine("#Region ""Constructors""")
        m_Output.AppendLine("")
        m_Output.AppendLine("        ''' <summary>")
        m_Output.AppendLine("        ''' Initializes a new instance of the class.")
        m_Output.AppendLine("        ''' </summary>")
        m_Output.AppendLine("        ''' <remarks>")
        m_Output.AppendLine("        ''' </remarks>")
        m_Output.AppendLine("        Public Sub New()")
        m_Output.AppendLine("            Me.CreateBlocks()")

        Me.GeneratePortFormats()

        m_Output.AppendLine("            Me.Width = " + m_Parameters.DefaultWidth.ToString())
        m_Output.AppendLine("        End Sub")
        m_Output.AppendLine("")
        m_Output.AppendLine("        ''' <summary>")
        m_Output.AppendLine("        ''' Initializes a new instance of the class from serialized data.")
        m_Output.AppendLine("        ''' </summary>")
        m_Output.AppendLine("        ''' <param name=""info"">The SerializationInfo object holding the data to deserialize.</param>")
        m_Output.AppendLine("        ''' <param name=""context"">The source from where the object is deserialized.</param>")
        m_Output.AppendLine("        ''' <remarks></remarks>")
        m_Output.AppendLine("        Protected Sub New(ByVal info As System.Runtime.Serialization.SerializationInfo, ByVal context As System.Runtime.Serialization.StreamingContext)")
        m_Output.AppendLine("            MyBase.New(info, context)")
        m_Output.AppendLine("            Me.CreateBlocks()")
        m_Output.AppendLine("        End Sub")
        m_Output.AppendLine("")
        m_Output.AppendLine("        ''' <summary>")
        m_Output.AppendLine("        ''' Creates the properties of the shape.")
        m_Output.AppendLine("        ''' </summary>")
        m_Output.AppendLine("        ''' <remarks></remarks>")
        m_Output.AppendLine("        Protected Overrides Sub CreateProperties()")

        ' Marks the inside of CreateProperties, where GenerateResources and
        ' GenerateBlockProperties insert each Properties.Add line. Those lines keep their call
        ' order because InsertText moves this marker past each insertion.
        m_CreatePropertiesEndPosition = m_Output.Length

        m_Output.AppendLine("        End Sub")
        m_Output.AppendLine("")
        ' Everything after this point belongs to CreateBlocks. All markers lie before it, which is
        ' why GenerateVariableForShape may insert straight into the StringBuilder without moving
        ' them.
        m_ConstructorsEndPosition = m_Output.Length

        m_Output.AppendLine("        ''' <summary>")
        m_Output.AppendLine("        ''' Creates the blocks and the links required to use the composite block.")
        m_Output.AppendLine("        ''' </summary>")
        m_Output.AppendLine("        ''' <remarks>")
        m_Output.AppendLine("        ''' </remarks>")
        m_Output.AppendLine("        Public Sub CreateBlocks()")
        ' The page size is copied from the document, so the generated block's page matches the
        ' drawing.
        m_Output.AppendLine("            Me.PageSize = New Size(" + m_Parameters.Document.PageSize.Width.ToString() + ", " + m_Parameters.Document.PageSize.Height.ToString() + ")")
        m_Output.AppendLine("")

        Me.GenerateCreateBlocks(m_Parameters.Document)

        m_Output.AppendLine("        End Sub")
        m_Output.AppendLine("")
        m_Output.AppendLine("#End Region")
        m_Output.AppendLine("")

    End Sub

    ''' <summary>
    ''' Runs only when the document is a CompositeBlock. It writes a format assignment for each
    ''' output port that has a valid format of one of the five known kinds. Any other format class
    ''' writes no line.
    ''' </summary>
    Private Sub GeneratePortFormats()
        If TypeOf (m_Parameters.Document) Is CompositeBlock Then
            m_Output.AppendLine("            'Port Formats")
            Dim block As CompositeBlock = CType(m_Parameters.Document, CompositeBlock)
            For Each outputPort As IOutputPort In block.OutputPorts
                If outputPort.Format IsNot Nothing AndAlso outputPort.Format.IsValid Then
                    Dim formatString As String = String.Empty
                    Select Case True
                        Case TypeOf (outputPort.Format) Is BooleanFormat
                            formatString = String.Format("New BooleanFormat(""{0}"", ""{1}"")", CType(outputPort.Format, BooleanFormat).TrueText, CType(outputPort.Format, BooleanFormat).FalseText)
                        Case TypeOf (outputPort.Format) Is DrfFormat
                            ' AutoSelect is written as the literal True or False.
                            formatString = String.Format("New DrfFormat(New Braretix.Network.Data.Lon.TypeFormatInfo(""{0}""), {1})", CType(outputPort.Format, DrfFormat).Format.FullFormatName, IIf(CType(outputPort.Format, DrfFormat).AutoSelect, "True", "False"))
                        Case TypeOf (outputPort.Format) Is ConstantTextFormat
                            formatString = String.Format("New ConstantTextFormat(""{0}"")", CType(outputPort.Format, ConstantTextFormat).Text)
                        Case TypeOf (outputPort.Format) Is EngineeringUnitsFormat
                            formatString = String.Format("New EngineeringUnitsFormat(Braretix.Network.Data.Units.EngineeringUnits.{0})", CType(outputPort.Format, EngineeringUnitsFormat).Units.Id.ToString())
                        Case TypeOf (outputPort.Format) Is EnumFormat
                            formatString = String.Format("New EnumFormat(""{0}"", ""{1}"")", CType(outputPort.Format, EnumFormat).ManagerKey, CType(outputPort.Format, EnumFormat).EnumerationKey)
                    End Select
                    If Not String.IsNullOrEmpty(formatString) Then
                        m_Output.AppendLine(String.Format("            Me.OutputPorts(""{0}"").Format = {1}", outputPort.Name, formatString))
                    End If
                End If
            Next
            m_Output.AppendLine()
        End If
    End Sub

    ''' <summary>
    ''' The clone is built with the generated default constructor, which recreates the inner blocks,
    ''' and then receives the shape properties through CopyShapeProperties.
    ''' </summary>
    Private Sub GenerateClone()
        m_Output.AppendLine("#Region ""Clone""")
        m_Output.AppendLine("")
        m_Output.AppendLine("        ''' <summary>")
        m_Output.AppendLine("        ''' Creates a copy of the current shape.")
        m_Output.AppendLine("        ''' </summary>")
        m_Output.AppendLine("        ''' <returns></returns>")
        m_Output.AppendLine("        ''' <remarks></remarks>")
        m_Output.AppendLine("        Public Overrides Function Clone() As Shape")
        m_Output.AppendLine("            Dim newShape As New " + m_Parameters.ClassName)
        m_Output.AppendLine("            Me.CopyShapeProperties(newShape)")
        m_Output.AppendLine("")
        m_Output.AppendLine("            Return newShape")
        m_Output.AppendLine("        End Function")
        m_Output.AppendLine("")
        m_Output.AppendLine("#End Region")
    End Sub

    Private Sub GenerateFooter()
        m_Output.AppendLine("    End Class")
        m_Output.AppendLine("")
        m_Output.AppendLine("End Namespace")
    End Sub

    ''' <summary>
    ''' Emits the CreateBlocks body for one document in phases: declare a variable per shape, create
    ''' exported ports, assign properties, add each shape to its container, create links, then
    ''' create the links that leave exported inputs. GenerateAddShape and GenerateLink look up both
    ''' ends by variable, so every shape is declared first. User-customizable composite shapes are
    ''' then expanded recursively into the same method.
    ''' </summary>
    Private Sub GenerateCreateBlocks(ByVal fromDocument As IDrawingDocument)
        If fromDocument.Shapes.Count > 0 Then
            m_Output.AppendLine("            'Create variables for shapes in document: " + fromDocument.Name)

            For Each shape As Shape In fromDocument.Shapes
                Me.GenerateVariableForShape(shape)
            Next
        End If

        m_Output.AppendLine("")
        m_Output.AppendLine("            'Create exported ports")
        ' The top document's exported ports are created only at the top-level call. A nested
        ' composite's ports were already written when its parent listed it as a shape, and the
        ' identity test stops them being written twice.
        If TypeOf (fromDocument) Is CompositeBlock AndAlso fromDocument Is m_Parameters.Document Then
            Me.GenerateExportedPorts(CType(fromDocument, CompositeBlock))
        End If
        For Each shape As Shape In fromDocument.Shapes
            If TypeOf (shape) Is CompositeBlock Then
                Me.GenerateExportedPorts(CType(shape, CompositeBlock))
            End If
        Next

        If fromDocument.Shapes.Count > 0 Then
            m_Output.AppendLine("")
            m_Output.AppendLine("            'Assign shapes properties")
            For Each shape As Shape In fromDocument.Shapes
                Me.GenerateShapeProperties(shape)
            Next

            m_Output.AppendLine("")
            m_Output.AppendLine("            'Add shapes in the composite block")
            For Each shape As Shape In fromDocument.Shapes
                Me.GenerateAddShape(shape)
            Next
        End If

        If fromDocument.Shapes.Count > 0 Then
            m_Output.AppendLine("")
            m_Output.AppendLine("            'Create links of blocks")
            For Each shape As Shape In fromDocument.Shapes
                If TypeOf (shape) Is Block Then
                    Me.GenerateLinksForBlock(CType(shape, Block))
                End If
            Next
        End If

        If TypeOf (fromDocument) Is CompositeBlock AndAlso CType(fromDocument, CompositeBlock).HasExportedInputs() Then
            m_Output.AppendLine("")
            m_Output.AppendLine("            'Create links of exported input ports")
            ' Links leaving an exported input start at the composite itself. They are written
            ' here, and GenerateLinksForBlock skips them.
            For Each inputPort As IInputPort In CType(fromDocument, CompositeBlock).InputPorts
                If TypeOf (inputPort) Is ExportedInputPort Then
                    For Each link As Link In CType(inputPort, ExportedInputPort).GetOutgoingLinks()
                        Me.GenerateLink(link)
                    Next
                End If
            Next
        End If

        ' The recursion shares m_BlockNameIndex and m_ShapeVariableName, so variable names stay
        ' unique across all levels of the single CreateBlocks method.
        For Each shape As Shape In fromDocument.Shapes
            If TypeOf (shape) Is CompositeBlock AndAlso CType(shape, CompositeBlock).UserCustomizable Then
                m_Output.AppendLine("")
                m_Output.AppendLine("")
                Me.GenerateCreateBlocks(CType(shape, CompositeBlock))
            End If
        Next
    End Sub

    ''' <summary>
    ''' Picks a unique variable for the shape and declares it. When resource management is enabled,
    ''' it also links the shape's limited-resource properties, and any block property declared in
    ''' its description, to properties of the generated class.
    ''' </summary>
    Private Sub GenerateVariableForShape(ByVal shape As Shape)
        Dim varName As String = shape.Name

        ' With AutoHandleVariableNames, every shape starts from shapeVariable and relies on the
        ' numeric suffix below. Otherwise spaces, # and & are removed and the first character is
        ' lowercased, so My Block becomes myBlock.
        If m_Parameters.AutoHandleVariableNames Then
            varName = "shapeVariable"
        Else
            varName = varName.Replace(" ", "")
            varName = varName.Replace("#", "")
            varName = varName.Replace("&", "")

            varName = Char.ToLower(varName.Chars(0)) + varName.Remove(0, 1)
        End If


        Dim blockCount As Integer
        ' The first use of a base name keeps it bare and records 0; each later use increments the
        ' count and appends it. Three shapes named My Block become myBlock, myBlock1 and myBlock2.
        If m_BlockNameIndex.ContainsKey(varName) Then
            blockCount = m_BlockNameIndex(varName)
            blockCount += 1
            m_BlockNameIndex(varName) = blockCount

            varName += blockCount.ToString()
        Else
            m_BlockNameIndex.Add(varName, 0)
        End If

        ' Remembered so a blank line can be inserted before this declaration if extra statements
        ' follow it.
        Dim variableStart As Integer = m_Output.Length
        m_ShapeVariableName.Add(shape, varName)
        m_Output.AppendLine("            Dim " + FormatWord(varName) + " As New " + FormatWord(shape.[GetType]().FullName))

        ' An inner block that manages its own resources has that turned off in the generated code,
        ' and the generated class takes over the role.
        If TypeOf (shape) Is ISelfResourceManageable Then
            ' Every such shape assigns the same parameter value, so the flag ends up True only
            ' when at least one such shape exists and resource management is enabled.
            m_IsSelfResourceManageable = Me.Parameters.EnableResourceManagement
            m_Output.AppendLine("            CType(" + FormatWord(varName) + ", ISelfResourceManageable).ResourceManagementEnabled = False")
        End If

        If Me.Parameters.EnableResourceManagement Then
            For Each prop As ShapeProperty In shape.Properties

                ' Each limited-resource property of the inner shape is linked to one class-level
                ' property per resource type and index. Inner properties sharing a type and index
                ' are therefore linked to the same class property.
                If TypeOf (prop) Is LimitedResourceProperty Then
                    Dim limited As LimitedPropertyInfo = Me.GetLimitedPropertyInfo(CType(prop, LimitedResourceProperty))
                    If limited IsNot Nothing Then
                        Dim propertyLinkStatement As String = "Me." + limited.Name + "Property.AddLinkedProperty("
                        propertyLinkStatement += FormatWord(varName) + "." + prop.Name + "Property)"
                        m_Output.AppendLine("            " + propertyLinkStatement)
                    End If
                End If
            Next

            ' Parsed only while resource management is on. The parsed info is also stored in
            ' m_BlockProperties for GenerateBlockProperties.
            Dim blockProperty As BlockPropertyInfo = GetBlockProperty(shape)
            If blockProperty IsNot Nothing Then
                ' A conditional property keeps the inner shape in a field named from the variable
                ' with m_ and a capital letter, so relay1 becomes m_Relay1. This lets the
                ' condition code in OnPropertyChanged reach the shape after construction.
                If blockProperty.Conditional Then
                    Dim memberVariable As String = "m_" + varName.Chars(0).ToString().ToUpperInvariant() + varName.Substring(1)
                    m_MemberVariables.Add("Private " + memberVariable + " As " + FormatWord(shape.[GetType]().FullName))

                    blockProperty.Condition = blockProperty.Condition.Replace("<varName>", memberVariable)
                    m_Output.AppendLine("            " + memberVariable + " = " + varName)

                Else

                    ' A direct property links the class property named in the description to the
                    ' inner shape's TargetName property.
                    Dim propertyLinkStatement As String = "Me." + blockProperty.Name + "Property.AddLinkedProperty("
                    propertyLinkStatement += FormatWord(varName) + "." + blockProperty.TargetName + "Property)"
                    m_Output.AppendLine("            " + propertyLinkStatement)
                End If

            End If

            ' Shapes that received extra statements get a blank line before and after them. The
            ' direct Insert is allowed because variableStart lies past all recorded markers.
            If TypeOf (shape) Is ISelfResourceManageable OrElse blockProperty IsNot Nothing Then
                m_Output.Insert(variableStart, Environment.NewLine)
                m_Output.AppendLine("")
            End If
        End If

    End Sub

    ''' <summary>
    ''' Returns the shared class-level property for the resource type and index of prop, creating it
    ''' the first time. Its name is the type name, then a count when the type already has entries,
    ''' then Index: indices 0 then 3 of a type named Timer give TimerIndex and Timer1Index.
    ''' PersistentValueResource yields Nothing, but its empty list is still registered.
    ''' </summary>
    Private Function GetLimitedPropertyInfo(ByVal prop As LimitedResourceProperty) As LimitedPropertyInfo
        If Not m_LimitedProperties.ContainsKey(prop.ResourceType) Then
            m_LimitedProperties.Add(prop.ResourceType, New List(Of LimitedPropertyInfo)())
        End If

        If prop.ResourceType Is GetType(PersistentValueResource) Then
            Return Nothing
        End If

        Dim propertyTypeList As List(Of LimitedPropertyInfo) = m_LimitedProperties(prop.ResourceType)

        Dim limitedProperty As LimitedPropertyInfo = Nothing
        ' Within one resource type's list the lookup is by index only, so the same index under two
        ' types gives two properties.
        For Each temp As LimitedPropertyInfo In propertyTypeList
            If temp.Index = prop.Index Then
                limitedProperty = temp
                Exit For
            End If
        Next

        If limitedProperty Is Nothing Then
            limitedProperty = New LimitedPropertyInfo()
            limitedProperty.Index = prop.Index
            limitedProperty.Type = prop.ResourceType
            limitedProperty.Name = prop.ResourceType.Name
            If propertyTypeList.Count > 0 Then
                limitedProperty.Name += propertyTypeList.Count.ToString()
            End If
            limitedProperty.Name += "Index"

            propertyTypeList.Add(limitedProperty)
        End If

        Return limitedProperty
    End Function

    ''' <summary>
    ''' Reads a property declaration from the shape's Description. Line breaks become ¤, so both ;
    ''' and line breaks separate the fields. The fields must come in this order: Prop:Name, then
    ''' optional DefaultValue, Description and Browsable, then DataType, LinkType, and last either
    ''' TargetName or a Condition that takes the rest of the text. For example,
    ''' Prop:Name=Speed;DataType=Integer;LinkType=Direct;TargetName=Value; gives a direct link from
    ''' Speed to Value. No description, or no match, gives Nothing.
    ''' </summary>
    Private Function GetBlockProperty(ByVal shape As Shape) As BlockPropertyInfo
        Dim description As String = shape.Description
        If String.IsNullOrEmpty(description) Then
            Return Nothing
        End If

        description = description.Replace(Environment.NewLine, "¤")

        Dim pattern As String
        Dim match As Match

        pattern = "\s*Prop:Name=(?<PropertyName>[^;¤]+)(;|¤)+"
        pattern += "(\s*DefaultValue=(?<DefaultValue>[^;¤]+)(;|¤)+)?"
        pattern += "(\s*Description=(?<Description>[^;¤]*)(;|¤)+)?"
        pattern += "(\s*Browsable=(?<Browsable>(False)|(True))(;|¤)+)?"
        pattern += "\s*DataType=(?<DataType>[^;¤]+)(;|¤)+"
        pattern += "\s*LinkType=(?<LinkType>(Direct)|(Conditional))(;|¤)+"
        pattern += "((\s*TargetName=(?<TargetName>[^;¤]+)(;|¤)+)|(\s*Condition=(?<Condition>.+)))"

        ' The match is case-sensitive and not anchored, so the keywords must be written exactly as
        ' in the pattern, but they may follow other text.
        match = Regex.Match(description, pattern)
        If Not match.Success Then
            Return Nothing
        End If

        Dim info As New BlockPropertyInfo()
        info.Name = match.Groups("PropertyName").Value
        If match.Groups("Browsable").Success Then
            ' Browsable stays False when the field is absent.
            info.Browsable = IIf(match.Groups("Browsable").Value.ToLower() = "true", True, False)
        End If
        If match.Groups("Description").Success Then
            info.Description = match.Groups("Description").Value
        End If
        If match.Groups("TargetName").Success Then
            info.TargetName = match.Groups("TargetName").Value
        End If
        If match.Groups("DefaultValue").Success Then
            info.DefaultValue = match.Groups("DefaultValue").Value
        End If
        info.Type = match.Groups("DataType").Value
        info.LinkType = match.Groups("LinkType").Value.ToLower()

        ' Line breaks are restored in the condition, each followed by 16 spaces. The text is then
        ' trimmed and its first line given the same indent, so the block fits inside the generated
        ' If in OnPropertyChanged.
        If info.Conditional Then
            info.Condition = match.Groups("Condition").Value.Replace("¤", Environment.NewLine + "                ")
            info.Condition = info.Condition.Trim()
            info.Condition = "                " + info.Condition
        End If

        ' Every parsed declaration is kept, repeated names included. GenerateBlockProperties
        ' declares each name once but writes every condition.
        m_BlockProperties.Add(info)

        Return info
    End Function

    ''' <summary>
    ''' Links leaving exported input ports are skipped here because GenerateCreateBlocks writes them
    ''' in their own phase.
    ''' </summary>
    Private Sub GenerateLinksForBlock(ByVal shape As Block)
        For Each link As Link In shape.OutgoingLinks
            If TypeOf (link.FromPort) Is ExportedInputPort Then
                Continue For
            End If
            Me.GenerateLink(link)
        Next
    End Sub

    ''' <summary>
    ''' Writes one Block.CreateLink call between the variables of the two port owners, which must
    ''' already be registered. An exported input is reached through its owner's InputPorts and an
    ''' exported output through its OutputPorts, because those ports belong to the composite itself.
    ''' All other ends use the usual output-to-input collections.
    ''' </summary>
    Private Sub GenerateLink(ByVal link As Link)
        Dim fromVariable As String = m_ShapeVariableName(DirectCast(link.FromPort.Block, Shape))
        Dim toVariable As String = m_ShapeVariableName(DirectCast(link.ToPort.Block, Shape))

        Dim fromSide As String = link.FromPort.Name
        Dim toSide As String = link.ToPort.Name

        Dim fromSideString As String
        If TypeOf (link.FromPort) Is ExportedInputPort Then
            fromSideString = "InputPorts"
        Else
            fromSideString = "OutputPorts"
        End If

        Dim toSideString As String
        If TypeOf (link.ToPort) Is ExportedOutputPort Then
            toSideString = "OutputPorts"
        Else
            toSideString = "InputPorts"
        End If

        m_Output.AppendLine("            Block.CreateLink(" & FormatWord(fromVariable) & "." & fromSideString & "(""" & fromSide & """), " & FormatWord(toVariable) & "." & toSideString & "(""" & toSide & """))")
    End Sub

    ''' <summary>
    ''' Adds the shape to the variable of the document that contains it: Me for the top composite,
    ''' or a nested composite's variable.
    ''' </summary>
    Private Sub GenerateAddShape(ByVal shape As Shape)
        Dim variableName As String = m_ShapeVariableName(shape)
        Dim documentVariableName As String = m_ShapeVariableName(CType(shape.Document, Shape))

        m_Output.AppendLine("            " + FormatWord(documentVariableName) + ".Shapes.Add(" + FormatWord(variableName) + ")")
    End Sub

    ''' <summary>
    ''' Writes the CreateExportedInput and CreateExportedOutput calls that rebuild a composite's
    ''' exported ports with their type and location. Only the top document and user-customizable
    ''' composites get these lines.
    ''' </summary>
    Private Sub GenerateExportedPorts(ByVal block As CompositeBlock)
        If Not (TypeOf (block) Is CompositeBlock AndAlso block.UserCustomizable) AndAlso Not block Is m_Parameters.Document Then
            Return
        End If

        Dim varName As String = m_ShapeVariableName(block)

        For Each port In block.InputPorts
            Dim exportedPort As ExportedInputPort = TryCast(port, ExportedInputPort)
            If exportedPort IsNot Nothing Then
                m_Output.AppendLine("            " + FormatWord(varName) + ".CreateExportedInput(""" + exportedPort.Name + """, PortType." + exportedPort.Type.ToString() + ", New Point(" + exportedPort.Location.X.ToString() + ", " + exportedPort.Location.Y.ToString() + "))")

                ' Automatic, the default, writes neither ConnectionType nor OptionalValue.
                If exportedPort.ConnectionType <> ExportedInputConnectionType.Automatic Then
                    m_Output.AppendLine("            CType(" + FormatWord(varName) + ".InputPorts(""" + exportedPort.Name + """), ExportedInputPort).ConnectionType = ExportedInputConnectionType." + exportedPort.ConnectionType.ToString())
                    m_Output.AppendLine("            CType(" + FormatWord(varName) + ".InputPorts(""" + exportedPort.Name + """), ExportedInputPort).OptionalValue = " + Me.GetStringForObjectConstruction(exportedPort.OptionalValue))
                End If
            End If
        Next

        For Each port As IOutputPort In block.OutputPorts
            If TypeOf (port) Is ExportedOutputPort Then
                m_Output.AppendLine("            " + FormatWord(varName) + ".CreateExportedOutput(""" + port.Name + """, PortType." + port.Type.ToString() + ", New Point(" + DirectCast(port, ExportedOutputPort).Location.X.ToString() + ", " + DirectCast(port, ExportedOutputPort).Location.Y.ToString() + "))")
            End If
        Next
    End Sub


    ''' <summary>
    ''' Makes a name usable as a VB identifier. Spaces become underscores, and the listed keywords,
    ''' matched regardless of case, are wrapped in brackets, so Next becomes [Next] and my var
    ''' becomes my_var. Dotted type names pass through unchanged because only the whole word is
    ''' compared.
    ''' </summary>
    Private Function FormatWord(ByVal word As String) As String

        Dim formattedWord As String
        formattedWord = word.Replace(" ", "_")
        Select Case formattedWord.ToLower()
            Case "and", "or", "not", "xor", "stop", "string", "as", _
                "byval", "byref", "public", "private", "protected", "friend", "class", "end", "sub", _
                "module", "imports", "next", "for", "while", "loop", "until", "do", "return", _
                "else", "case", "select", "each", "if", "endif", "orelse", "andalso", "dim", _
                "true", "false", "typeof", "nothing", "is", "of", "integer", "long", "single", "double", _
                "byte", "date", "function"
                Return "[" + formattedWord + "]"
            Case Else
                Return formattedWord
        End Select

    End Function

    ''' <summary>
    ''' Writes an assignment for each writable property that the descriptor can reset and
    ''' CanGenerateProperty allows. For a property with a DefaultValue attribute, the
    ''' reflection-based descriptor can reset only a value that differs from that default, so
    ''' default values produce no line.
    ''' </summary>
    Private Sub GenerateShapeProperties(ByVal shape As Shape)
        Dim properties As PropertyDescriptorCollection = TypeDescriptor.GetProperties(shape)
        Dim varName As String = m_ShapeVariableName(shape)

        For Each pd As PropertyDescriptor In properties

            If pd.IsReadOnly Then
                Continue For
            End If

            If Not pd.CanResetValue(shape) Then
                Continue For
            End If

            If Not Me.CanGenerateProperty(shape, pd.Name) Then
                Continue For
            End If

            m_Output.AppendLine("            " + FormatWord(varName) + "." + pd.Name + " = " + Me.GetStringForObjectConstruction(pd.GetValue(shape)))
        Next

    End Sub

    ''' <summary>
    ''' Limited-resource properties are handled by linking instead of assignment. Width, size, left
    ''' and top, compared regardless of case, are never written.
    ''' </summary>
    Private Function CanGenerateProperty(ByVal shape As Shape, _
            ByVal propertyName As String) As Boolean

        If TypeOf (shape.Properties(propertyName)) Is LimitedResourceProperty Then
            Return False
        End If

        Select Case propertyName.ToLower
            Case "width", "size", "left", "top"
                Return False
            Case Else
                Return True
        End Select
    End Function

    ''' <summary>
    ''' Turns a property value into VB source that recreates it. The cases are tested in order, so
    ''' Nothing is handled before any GetType call on obj; anything unmatched falls back to
    ''' ToString.
    ''' </summary>
    Private Function GetStringForObjectConstruction(ByVal obj As Object) As String

        Select Case True

            Case obj Is Nothing
                Return String.Empty
            Case TypeOf (obj) Is Boolean
                Return obj.ToString()
            Case TypeOf (obj) Is String
                Dim str As String = CType(obj, String)
                ' Quotes are doubled and line breaks become concatenations with
                ' Environment.NewLine, so a"b becomes "a""b". CRLF is replaced before a lone CR,
                ' so one pair yields one NewLine.
                str = str.Replace("""", """""")
                str = str.Replace(Environment.NewLine, """ & Environment.NewLine & """)
                str = str.Replace(vbCr, """ & Environment.NewLine & """)
                Return """" + str + """"
            Case TypeOf (obj) Is Integer OrElse _
                TypeOf (obj) Is Short OrElse _
                TypeOf (obj) Is Long OrElse _
                TypeOf (obj) Is ULong OrElse _
                TypeOf (obj) Is UInteger OrElse _
                TypeOf (obj) Is UShort
                ' The 0 format writes integral values without group separators or decimals.
                Return String.Format("{0:0}", obj)
            Case TypeOf (obj) Is Single
                If Single.IsNegativeInfinity(CType(obj, Single)) Then
                    Return "Single.NegativeInfinity"
                ElseIf Single.IsPositiveInfinity(CType(obj, Single)) Then
                    Return "Single.PositiveInfinity"
                ElseIf Single.IsNaN(CType(obj, Single)) Then
                    Return "Single.NaN"
                Else
                    ' Invariant culture keeps the decimal point a period, so 1.5 is written as 1.5
                    ' whatever the current culture.
                    Return CType(obj, Single).ToString(CultureInfo.InvariantCulture)
                End If
            Case TypeOf (obj) Is Double
                If Double.IsNegativeInfinity(CType(obj, Double)) Then
                    Return "Double.NegativeInfinity"
                ElseIf Double.IsPositiveInfinity(CType(obj, Double)) Then
                    Return "Double.PositiveInfinity"
                ElseIf Double.IsNaN(CType(obj, Double)) Then
                    Return "Double.NaN"
                Else
                    Return CType(obj, Double).ToString(CultureInfo.InvariantCulture)
                End If
            Case TypeOf (obj) Is Point
                Return "New Point(" + CType(obj, Point).X.ToString() + ", " + CType(obj, Point).Y.ToString() + ")"
            Case TypeOf (obj) Is Size
                Return "New Size(" + CType(obj, Size).Width.ToString() + ", " + CType(obj, Size).Height.ToString() + ")"
            Case TypeOf (obj) Is Rectangle
                Return "New Rectangle(" + CType(obj, Rectangle).X.ToString() + ", " + CType(obj, Rectangle).Y.ToString() + ", " + CType(obj, Rectangle).Width.ToString() + ", " + CType(obj, Rectangle).Height.ToString() + ")"
            Case obj.GetType().IsEnum
                ' Written as the enum's full type name followed by the member name.
                Return obj.GetType().FullName + "." + obj.ToString()
            Case obj.GetType() Is GetType(Font)
                Dim font As Font = CType(obj, Font)
                ' The style is passed as its integer inside a string, which Enum.Parse accepts.
                ' The size uses invariant culture and is wrapped in CSng.
                Return String.Format("New Font(""{0}"", CSng({1}), CType(System.Enum.Parse(GetType(System.Drawing.FontStyle), ""{2}""), System.Drawing.FontStyle))", font.Name, font.Size.ToString(CultureInfo.InvariantCulture), CInt(font.Style))
            Case obj.GetType() Is GetType(Color)
                ' The ARGB integer restores the exact color, alpha included.
                Return String.Format("Color.FromArgb({0})", CType(obj, Color).ToArgb())
            Case Else
                Return obj.ToString()
        End Select
    End Function

    ''' <summary>
    ''' Acts only when some inner shape manages its own resources and management is enabled. The
    ''' generated class then implements ISelfResourceManageable and gets one Integer property plus
    ''' one Properties.Add line per shared limited-resource property. It also gets a
    ''' ResourceManagementEnabled implementation at the end of the Properties region and a backing
    ''' field that starts at True.
    ''' </summary>
    Private Sub GenerateResources()
        Dim [inherits] As String
        If m_IsSelfResourceManageable Then
            [inherits] = "        Implements ISelfResourceManageable" + Environment.NewLine
            ' Inserted first, right after the Inherits line, so it stays ahead of the enums and
            ' member variables inserted at the same marker later.
            Me.InsertText(m_InheritsEndPosition, [inherits])

            For Each type As Type In m_LimitedProperties.Keys
                For Each prop As LimitedPropertyInfo In m_LimitedProperties(type)
                    Me.GenerateBlockProperty(prop.Name, "Integer", "LimitedResourceProperty", False, String.Empty, String.Empty)
                    [inherits] = "            Me.Properties.Add(New LimitedResourceProperty(""" + prop.Name + """, GetType(" + prop.Type.FullName + ")))"
                    [inherits] += Environment.NewLine
                    Me.InsertText(m_CreatePropertiesEndPosition, [inherits])
                Next
            Next

            [inherits] = "        ''' <summary>" + Environment.NewLine
            [inherits] += "        ''' Indicates whether the resource management is enabled for the block." + Environment.NewLine
            [inherits] += "        ''' The resource management will be disabled when a block is placed in" + Environment.NewLine
            [inherits] += "        ''' a bigger block that managed the resources of its sub-blocks." + Environment.NewLine
            [inherits] += "        ''' </summary>" + Environment.NewLine
            [inherits] += "        ''' <value></value>" + Environment.NewLine
            [inherits] += "        ''' <returns></returns>" + Environment.NewLine
            [inherits] += "        ''' <remarks></remarks>" + Environment.NewLine
            [inherits] += "        Private Property ResourceManagementEnabled() As Boolean Implements ISelfResourceManageable.ResourceManagementEnabled" + Environment.NewLine
            [inherits] += "            Get" + Environment.NewLine
            [inherits] += "                Return m_ResourceManagementEnabled" + Environment.NewLine
            [inherits] += "            End Get" + Environment.NewLine
            [inherits] += "            Set(ByVal value As Boolean)" + Environment.NewLine
            [inherits] += "                m_ResourceManagementEnabled = value" + Environment.NewLine
            [inherits] += "            End Set" + Environment.NewLine
            [inherits] += "        End Property" + Environment.NewLine
            [inherits] += Environment.NewLine
            Me.InsertText(m_PropertiesEndPosition, [inherits])

            m_MemberVariables.Add("Private m_ResourceManagementEnabled As Boolean = True")
        End If
    End Sub

    ''' <summary>
    ''' Declares each queued enum once, comparing names regardless of case so the first declaration
    ''' wins, and inserts them after the Implements clause if there is one. A newline is inserted
    ''' even when no enum is queued.
    ''' </summary>
    Private Sub GenerateEnumerations()
        Dim declarations As String = String.Empty

        Dim processedEnums As New List(Of String)
        For Each enumInfo As EnumInfo In m_EnumsToGenerate
            If processedEnums.Contains(enumInfo.EnumName.ToLower()) Then
                Continue For
            End If

            processedEnums.Add(enumInfo.EnumName.ToLower())
            declarations += Environment.NewLine
            declarations += "#Region ""Enumeration " + enumInfo.EnumName + """" + Environment.NewLine
            declarations += Environment.NewLine
            declarations += "        Public Enum " + enumInfo.EnumName + Environment.NewLine
            For Each enumMember As KeyValuePair(Of Integer, String) In enumInfo.EnumMembers
                declarations += "            " + enumMember.Value + " = " + enumMember.Key.ToString() + Environment.NewLine
            Next
            declarations += "        End Enum" + Environment.NewLine
            declarations += Environment.NewLine
            declarations += "#End Region" + Environment.NewLine
        Next

        declarations += Environment.NewLine
        Me.InsertText(m_InheritsEndPosition, declarations)
    End Sub

    ''' <summary>
    ''' Emits each collected field, marked NonSerialized, inside a region placed after the enum
    ''' declarations. The region is written even when empty.
    ''' </summary>
    Private Sub GenerateMemberVariables()
        Dim memberVariables As String = Environment.NewLine
        memberVariables += "#Region ""Member Variables""" + Environment.NewLine
        memberVariables += Environment.NewLine
        For Each variableDeclaration As String In m_MemberVariables
            memberVariables += "        <NonSerialized()> _" + Environment.NewLine
            memberVariables += "        " + variableDeclaration + Environment.NewLine
            memberVariables += Environment.NewLine
        Next
        memberVariables += "#End Region" + Environment.NewLine

        Me.InsertText(m_InheritsEndPosition, memberVariables)
    End Sub

    ''' <summary>
    ''' Inserts two properties at the end of the Properties region. A hidden NameProperty returns
    ''' the propertyType object from Me.Properties, and a public Name of dataType reads and writes
    ''' its Value. Optional Browsable, Description and DefaultValue attributes are combined into one
    ''' attribute list.
    ''' </summary>
    Private Sub GenerateBlockProperty(ByVal name As String, _
            ByVal dataType As String, _
            ByVal propertyType As String, _
            ByVal browsable As Boolean, _
            ByVal description As String, _
            ByVal defaultValue As String)

        Dim propertyDeclarations As String = "        ''' <summary>" + Environment.NewLine
        propertyDeclarations += "        ''' Returns the " + name + " property." + Environment.NewLine
        propertyDeclarations += "        ''' </summary>" + Environment.NewLine
        propertyDeclarations += "        ''' <value></value>" + Environment.NewLine
        propertyDeclarations += "        ''' <returns></returns>" + Environment.NewLine
        propertyDeclarations += "        ''' <remarks></remarks>" + Environment.NewLine
        propertyDeclarations += "        <Browsable(False)> _" + Environment.NewLine
        propertyDeclarations += "        Public ReadOnly Property " + name + "Property() As " + propertyType + Environment.NewLine
        propertyDeclarations += "            Get" + Environment.NewLine
        propertyDeclarations += "                Return Me.Properties(""" + name + """)" + Environment.NewLine
        propertyDeclarations += "            End Get" + Environment.NewLine
        propertyDeclarations += "        End Property" + Environment.NewLine
        propertyDeclarations += Environment.NewLine
        propertyDeclarations += "        ''' <summary>" + Environment.NewLine
        propertyDeclarations += "        ''' Gets or sets the " + name + Environment.NewLine
        propertyDeclarations += "        ''' </summary>" + Environment.NewLine
        propertyDeclarations += "        ''' <value></value>" + Environment.NewLine
        propertyDeclarations += "        ''' <returns></returns>" + Environment.NewLine
        propertyDeclarations += "        ''' <remarks></remarks>" + Environment.NewLine

        Dim attributes As New List(Of String)

        If Not browsable Then
            attributes.Add("Browsable(False)")
        End If
        If Not String.IsNullOrEmpty(description) Then
            attributes.Add("Description(""" + description + """)")
        End If
        If Not String.IsNullOrEmpty(defaultValue) Then
            attributes.Add("DefaultValue(" + defaultValue + ")")
        End If

        ' For a non-browsable property with description Speed and default 5, the line becomes
        ' <Browsable(False), Description("Speed"), DefaultValue(5)> _.
        If attributes.Count > 0 Then
            Dim attributeString As String = "        <"
            For index As Integer = 0 To attributes.Count - 1
                attributeString += attributes(index)
                If index < attributes.Count - 1 Then
                    attributeString += ", "
                End If
            Next

            attributeString += "> _" + Environment.NewLine
            propertyDeclarations += attributeString
        End If

        propertyDeclarations += "        Public Property " + name + "() As " + dataType + Environment.NewLine
        propertyDeclarations += "            Get" + Environment.NewLine
        propertyDeclarations += "                Return Me." + name + "Property.Value" + Environment.NewLine
        propertyDeclarations += "            End Get" + Environment.NewLine
        propertyDeclarations += "            Set(ByVal Value As " + dataType + ")" + Environment.NewLine
        propertyDeclarations += "                Me." + name + "Property.Value = Value" + Environment.NewLine
        propertyDeclarations += "            End Set" + Environment.NewLine
        propertyDeclarations += "        End Property" + Environment.NewLine
        propertyDeclarations += Environment.NewLine

        Me.InsertText(m_PropertiesEndPosition, propertyDeclarations)
    End Sub

    ''' <summary>
    ''' Declares one property per distinct name, compared regardless of case, and registers it in
    ''' CreateProperties; the first declaration of a name decides its type and default. If any
    ''' declaration is conditional, an OnPropertyChanged override is appended with one If block per
    ''' conditional declaration, repeated names included.
    ''' </summary>
    Private Sub GenerateBlockProperties()
        Dim createProperty As String
        Dim processedProperties As New List(Of String)
        Dim anyConditionalProperty As Boolean

        For Each propertyInfo As BlockPropertyInfo In m_BlockProperties
            ' Checked before the duplicate test, so a repeated conditional name still causes the
            ' override to be written.
            If propertyInfo.Conditional Then
                anyConditionalProperty = True
            End If

            If processedProperties.Contains(propertyInfo.Name.ToLower()) Then
                Continue For
            End If
            processedProperties.Add(propertyInfo.Name.ToLower())

            Dim enumInfo As EnumInfo = propertyInfo.GetEnumInfo()
            Dim propertyType As String
            Dim defaultValueString As String
            If enumInfo Is Nothing Then
                ' A plain data type such as Integer gives the property class IntegerProperty.
                propertyType = propertyInfo.Type + "Property"
                defaultValueString = propertyInfo.DefaultValue
                Me.GenerateBlockProperty(propertyInfo.Name, propertyInfo.Type, propertyType, propertyInfo.Browsable, propertyInfo.Description, propertyInfo.DefaultValue)
            Else
                ' Enum-typed properties are stored as IntegerProperty but exposed with the enum
                ' type. For "Enum:Mode(Off:0, On:1)" with default "Off", the attribute is
                ' DefaultValue(GetType(Mode), "Off") and the stored default is CInt(Mode.Off). Without
                ' a default, neither is written.
                propertyType = "IntegerProperty"
                defaultValueString = If(String.IsNullOrEmpty(propertyInfo.DefaultValue), Nothing, "CInt(" + enumInfo.EnumName + "." + propertyInfo.DefaultValue + ")")
                Me.GenerateBlockProperty(propertyInfo.Name, _
                    enumInfo.EnumName, _
                    "IntegerProperty", _
                    propertyInfo.Browsable, propertyInfo.Description, _
                    If(defaultValueString Is Nothing, Nothing, "GetType(" + enumInfo.EnumName + "), """ + propertyInfo.DefaultValue + """"))
                Me.m_EnumsToGenerate.Add(enumInfo)
            End If

            ' With a default, the value is passed twice to the property constructor; without one,
            ' only the name is passed.
            If String.IsNullOrEmpty(defaultValueString) Then
                createProperty = "            Me.Properties.Add(New " + propertyType + "(""" + propertyInfo.Name + """))"
            Else
                createProperty = "            Me.Properties.Add(New " + propertyType + "(""" + propertyInfo.Name + """, " + defaultValueString + ", " + defaultValueString + "))"
            End If
            createProperty += Environment.NewLine
            Me.InsertText(m_CreatePropertiesEndPosition, createProperty)
        Next

        If anyConditionalProperty Then
            createProperty = Environment.NewLine
            createProperty += "#Region ""OnPropertyChanged""" + Environment.NewLine
            createProperty += Environment.NewLine
            createProperty += "        ''' <summary>" + Environment.NewLine
            createProperty += "        ''' Process some special operations when the value of a property has changed." + Environment.NewLine
            createProperty += "        ''' </summary>" + Environment.NewLine
            createProperty += "        ''' <param name=""prop"">The property having changed.</param>" + Environment.NewLine
            createProperty += "        ''' <param name=""oldValue"">The value of the property before change.</param>" + Environment.NewLine
            createProperty += "        ''' <param name=""newValue"">The new value of the property.</param>" + Environment.NewLine
            createProperty += "        ''' <remarks></remarks>" + Environment.NewLine
            createProperty += "        Protected Overrides Sub OnPropertyChanged(ByVal prop As ShapeProperty, ByVal oldValue As Object, ByVal newValue As Object)" + Environment.NewLine
            For Each propertyInfo As BlockPropertyInfo In m_BlockProperties
                If propertyInfo.Conditional Then
                    createProperty += "            If prop Is Me." + propertyInfo.Name + "Property Then" + Environment.NewLine
                    createProperty += propertyInfo.Condition + Environment.NewLine
                    createProperty += "            End If" + Environment.NewLine
                    createProperty += Environment.NewLine
                End If
            Next
            createProperty += "            MyBase.OnPropertyChanged(prop, oldValue, newValue)" + Environment.NewLine
            createProperty += "        End Sub" + Environment.NewLine
            createProperty += Environment.NewLine
            createProperty += "#End Region" + Environment.NewLine

            ' Appended at the current end, after the Clone region and before the footer.
            m_Output.Append(createProperty)
        End If

        m_Output.AppendLine()
    End Sub

#End Region

    ''' <summary>
    ''' Inserts text and moves each marker at or after the insertion point by the text's length, so
    ''' markers keep pointing at the same place. A marker equal to position moves too, so repeated
    ''' inserts at one marker come out in call order. For example, inserting 10 characters at a
    ''' properties marker of 500 makes it 510 and a constructors marker of 900 becomes 910, while an
    ''' inherits marker of 200 stays.
    ''' </summary>
    Private Sub InsertText(ByVal position As Integer, ByVal text As String)
        m_Output.Insert(position, text)

        If position <= m_InheritsEndPosition Then
            m_InheritsEndPosition += text.Length
        End If
        If position <= m_PropertiesEndPosition Then
            m_PropertiesEndPosition += text.Length
        End If
        If position <= m_ConstructorsEndPosition Then
            m_ConstructorsEndPosition += text.Length
        End If
        If position <= m_CreatePropertiesEndPosition Then
            m_CreatePropertiesEndPosition += text.Length
        End If
    End Sub


    Private m_Parameters As ClassGeneratorParameters
    ''' <summary>
    ''' All generated text: sections are appended in order, and later text is spliced in at the
    ''' markers.
    ''' </summary>
    Private m_Output As New StringBuilder()
    ''' <summary>
    ''' For each base variable name, the highest numeric suffix used so far.
    ''' </summary>
    Private m_BlockNameIndex As New Dictionary(Of String, Integer)()
    ''' <summary>
    ''' Maps each shape, and the top composite document, to its variable name in the generated code.
    ''' </summary>
    Private m_ShapeVariableName As New Dictionary(Of Shape, String)()
    ''' <summary>
    ''' Shared limited-resource properties, grouped by resource type.
    ''' </summary>
    Private m_LimitedProperties As New Dictionary(Of Type, List(Of LimitedPropertyInfo))()
    ''' <summary>
    ''' Insertion markers kept current by InsertText.
    ''' </summary>
    Private m_InheritsEndPosition As Integer
    Private m_PropertiesEndPosition As Integer
    Private m_ConstructorsEndPosition As Integer
    Private m_CreatePropertiesEndPosition As Integer
    ''' <summary>
    ''' True when GenerateResources must make the class implement ISelfResourceManageable.
    ''' </summary>
    Private m_IsSelfResourceManageable As Boolean
    Private m_BlockProperties As New List(Of BlockPropertyInfo)()
    ''' <summary>
    ''' Field declarations written by GenerateMemberVariables.
    ''' </summary>
    Private m_MemberVariables As New List(Of String)()
    ''' <summary>
    ''' Enums queued by GenerateBlockProperties, possibly repeated.
    ''' </summary>
    Private m_EnumsToGenerate As New List(Of EnumInfo)()

End Class
End Namespace
