' Builds a catalogue of named groups of tools from XML, taken either from a stream or from a
' manifest resource inside an assembly file. Loading walks Toolbox, then Group, then Tool nodes.
' Each tool's type name is resolved and instantiated by reflection to give a prototype object, and
' an image is attached to it. When a customization flag is set, that image is recoloured and
' cached per type. Groups and elements are kept sorted by name, ignoring case. Merge folds another
' toolbox in by group name, adding only elements whose names are not already present.
Imports System.Drawing
Imports System.IO
Imports System.Linq
Imports System.Xml
Imports Braretix.Gpl.Info.Odm
Imports Braretix.Gpl.Model.Shapes
Imports Braretix.Gpl.Model.Shapes.Blocks
Imports Braretix.Shared.Runtime
Imports Braretix.Shared.Tools
Imports Braretix.Shared.Xml

Namespace Toolboxes
    ''' <summary>
    ''' Base class that represent a toolbox, that is to say a list of groups
    ''' with list of graphical objects inside.
    ''' </summary>
    ''' <remarks></remarks>
    Public Class Toolbox

#Region "Properties"

        ''' <summary>
        ''' Name of this toolbox.
        ''' </summary>
        ''' <value></value>
        ''' <returns></returns>
        ''' <remarks></remarks>
        Public Property Name As String

        ''' <summary>
        ''' Description of this toolbox.
        ''' </summary>
        ''' <value></value>
        ''' <returns></returns>
        ''' <remarks></remarks>
        Public Property Description As String

        ''' <summary>
        ''' File name from which the toolbox has been loaded.
        ''' </summary>
        ''' <value></value>
        ''' <returns></returns>
        ''' <remarks></remarks>
        Public Property FileName As String

        ''' <summary>
        ''' Groups in this toolbox.
        ''' </summary>
        ''' <value></value>
        ''' <returns></returns>
        ''' <remarks></remarks>
        Public ReadOnly Property Groups As List(Of ToolboxGroup)

        ''' <summary>
        ''' Returns the version of the toolbox, based on the
        ''' file version number of the file is was loaded from.
        ''' </summary>
        ''' <remarks></remarks>
        Public Property FileVersion As Version

        ''' <summary>
        ''' Set from customization settings on each LoadFromXml and read by AssignElementImage,
        ''' including during Merge, so merged elements follow this toolbox's setting and not the
        ''' source's.
        ''' </summary>
        Private m_NeedToCustomizeImages As Boolean

#End Region

#Region "Constructor"

        ''' <summary>
        ''' Initializes a new instance of Toolbox.
        ''' </summary>
        ''' <remarks></remarks>
        Public Sub New()
            ' Starts with an empty group list and no name, file or version; LoadFromXml or Merge
            ' fills it.
            Groups = New List(Of ToolboxGroup)()
        End Sub

        Public Sub New(stream As Stream)
            Groups = New List(Of ToolboxGroup)()
            Dim xmlString As String

            ' Disposing the StreamReader also closes the stream passed in, so the caller cannot
            ' reuse it afterwards.
            Using reader As New StreamReader(stream)
                xmlString = reader.ReadToEnd()
            End Using

            ' Name and description come only from the XML here; FileName and FileVersion stay
            ' Nothing.
            LoadFromXml(xmlString)
        End Sub

        Public Sub New(filename As String)
            Groups = New List(Of ToolboxGroup)()
            Dim assembly = Reflection.Assembly.LoadFrom(filename)
            Dim names = assembly.GetManifestResourceNames()
            ' Takes the first manifest resource whose name ends with "ToolBox.xml", ignoring case,
            ' so "My.Tools.toolbox.xml" matches; when several match, the order returned by the
            ' assembly decides.
            Dim resourceName As String = names.FirstOrDefault(Function(candidate)
                Return candidate.EndsWith("ToolBox.xml", StringComparison.InvariantCultureIgnoreCase)
            End Function)

            ' An assembly without such a resource is rejected with an ArgumentException that names
            ' the file.
            If String.IsNullOrEmpty(resourceName) Then
                Throw New ArgumentException(String.Format("The file '{0}' is not a valid toolbox.", filename))
            End If

            Dim xmlString As String

            Using reader As New StreamReader(assembly.GetManifestResourceStream(resourceName))
                xmlString = reader.ReadToEnd()
            End Using

            LoadFromXml(xmlString)

            ' The assembly must carry both title and description attributes, because indexing
            ' element (0) throws when either is missing. These are assigned after LoadFromXml, so
            ' they override the name and description read from the XML.
            Dim titleAttribute As Reflection.AssemblyTitleAttribute = CType(assembly.GetCustomAttributes(GetType(Reflection.AssemblyTitleAttribute), False)(0), Reflection.AssemblyTitleAttribute)
            Dim descriptionAttribute As Reflection.AssemblyDescriptionAttribute = CType(assembly.GetCustomAttributes(GetType(Reflection.AssemblyDescriptionAttribute), False)(0), Reflection.AssemblyDescriptionAttribute)
            Me.FileName = filename
            Name = titleAttribute.Title
            Description = descriptionAttribute.Description

            Try
                FileVersion = New Version(FileVersionInfo.GetVersionInfo(filename).FileVersion)
            Catch ex As Exception
                FileVersion = New Version(1, 0)
            End Try
        End Sub

#End Region

#Region "Public methods"

        ''' <summary>
        ''' Loads the toolbox from a XML string.
        ''' </summary>
        ''' <param name="xml">The XML string.</param>
        ''' <remarks></remarks>
        Public Sub LoadFromXml(xml As String)
            Dim document As XmlDocument = New XmlDocument()
            ' With no resolver, parsing does not fetch external DTDs or entities.
            document.XmlResolver = Nothing
            document.LoadXml(xml)
            ' Relative to the document node this selects a root element named Toolbox; any other
            ' root leaves the toolbox unchanged without an error.
            Dim xmlToolboxNode As XmlNode = document.SelectSingleNode("child::Toolbox")

            If xmlToolboxNode IsNot Nothing Then
                Name = XmlTools.GetAttributeValue("name", xmlToolboxNode, OdmInfo.CompanyName)
                Description = XmlTools.GetAttributeValue("description", xmlToolboxNode, String.Empty)

                ' The placeholder is matched case-insensitively through ToLower and replaces both
                ' the name and the description.
                If Name.ToLower() = "{companyname}" Then
                    Name = OdmInfo.CompanyName
                    Description = String.Format("Default {0} Toolbox", OdmInfo.CompanyName)
                End If

                Me.m_NeedToCustomizeImages = CBool(CustomizablePropertyManager.GetPropertyValue(Me.GetType, "RepaintImage", False))
                Dim xmlGroup As XmlNode

                ' The search runs from the document, so every Group element at any depth is
                ' loaded.
                For Each xmlGroup In document.SelectNodes("descendant::Group")
                    LoadGroup(xmlGroup)
                Next

                Groups.Sort(Function(groupA, groupB) String.Compare(groupA.Name, groupB.Name, True))
            End If
        End Sub

        ''' <summary>
        ''' Loads a group from a XML node.
        ''' </summary>
        ''' <param name="xmlGroup">The XML node.</param>
        ''' <remarks></remarks>
        Private Sub LoadGroup(xmlGroup As XmlNode)
            Dim newGroup As New ToolboxGroup
            ' The name attribute is required; a Group without it throws a NullReferenceException.
            newGroup.Name = xmlGroup.Attributes("name").Value
            Dim xmlTool As XmlNode

            ' The search is relative to this group, so the tools of a Group nested inside it are
            ' loaded into both the outer and the inner group.
            For Each xmlTool In xmlGroup.SelectNodes("descendant::Tool")
                LoadElement(newGroup, xmlTool)
            Next

            ' A group with no loadable tool is dropped. Duplicate group names are not merged here,
            ' so each becomes its own entry.
            If newGroup.Elements.Count > 0 Then
                Groups.Add(newGroup)
            End If

            newGroup.Elements.Sort(Function(elementA, elementB) String.Compare(elementA.Name, elementB.Name, True))
        End Sub

        ''' <summary>
        ''' Loads a toolbox element from a XML node.
        ''' </summary>
        ''' <param name="targetGroup">The group where this element is going to be added.</param>
        ''' <param name="xmlTool">The XML node.</param>
        ''' <remarks></remarks>
        Private Sub LoadElement(targetGroup As ToolboxGroup, xmlTool As XmlNode)
            Dim graphicalObject As IGraphicalObject
            ' The type attribute is required. A type that cannot be resolved or created gives
            ' Nothing, and the tool is skipped.
            graphicalObject = GetGraphicalObjectFromType(xmlTool.Attributes("type").Value)

            If graphicalObject IsNot Nothing Then
                Dim newElement = New ToolboxElement
                ' An optional name attribute overrides the object's own Name.
                If xmlTool.Attributes.GetNamedItem("name") IsNot Nothing Then
                    newElement.Name = xmlTool.Attributes("name").Value
                Else
                    newElement.Name = graphicalObject.Name
                End If

                newElement.Type = graphicalObject.GetType()
                newElement.BaseInstance = graphicalObject
                AssignElementImage(newElement)
                targetGroup.Elements.Add(newElement)
            End If
        End Sub

        Private Sub AssignElementImage(element As ToolboxElement)
            ' The checks run in this order, so an object matching several types takes the first
            ' branch.
            If TypeOf element.BaseInstance Is Shape Then
                element.Image = CType(element.BaseInstance, Shape).GetImage()
            ElseIf TypeOf element.BaseInstance Is ExportedInputPort Then
                element.Image = CType(ResourceObjectStore.GetResourceObject("ExportedInputPort", "ApplicationImages", My.Resources.BlockImages.ResourceManager), Drawing.Image)
                ' The fixed names replace any name taken from the XML.
                element.Name = "Exported Input"
            ElseIf TypeOf element.BaseInstance Is ExportedOutputPort Then
                element.Image = CType(ResourceObjectStore.GetResourceObject("ExportedOutputPort", "ApplicationImages", My.Resources.BlockImages.ResourceManager), Drawing.Image)
                element.Name = "Exported Output"
            Else
                element.Image = Shape.DefaultShapeImage
            End If

            If Me.m_NeedToCustomizeImages Then
                CustomizeElementImage(element)
            End If
        End Sub

        Private Sub CustomizeElementImage(element As ToolboxElement)
            ' Customizing happens only when there is an image and the Block type defines
            ' "ChangeImage".
            If element.Image IsNot Nothing AndAlso CustomizablePropertyManager.Exists(GetType(Block), "ChangeImage") Then
                ' The converted image is cached per type under "ImageReversed", so the first
                ' element of a type does the conversion and later elements of that type reuse the
                ' stored image.
                If CustomizablePropertyManager.Exists(element.Type, "ImageReversed") Then
                    element.Image = CType(CustomizablePropertyManager.GetPropertyValue(element.Type, "ImageReversed"), System.Drawing.Image)
                Else
                    Dim imageColorInTree As Color = Color.Black
                    If CustomizablePropertyManager.Exists(GetType(Block), "ChangeBlockImageColorInTree") Then
                        ' The colour is read from "BlockImageColorInTree" only when
                        ' "ChangeBlockImageColorInTree" exists; otherwise black is used.
                        imageColorInTree = CType(CustomizablePropertyManager.GetPropertyValue(GetType(Block), "BlockImageColorInTree"), System.Drawing.Color)
                    End If

                    ' The image must be a Bitmap, or the cast throws an InvalidCastException.
                    element.Image = ImageTools.ConvertToColor(CType(element.Image, System.Drawing.Bitmap), imageColorInTree)
                    CustomizablePropertyManager.AddPropertyValue(element.Type, "ImageReversed", element.Image)
                End If
            End If
        End Sub

        ''' <summary>
        ''' Returns a instance of IGraphicalObject corresponding to the given type.
        ''' </summary>
        ''' <param name="typeName">Type of the element to add to the toolbox.</param>
        ''' <returns>A instance of graphical object or nothing if the type is not found.</returns>
        ''' <remarks></remarks>
        Private Function GetGraphicalObjectFromType(typeName As String) As IGraphicalObject
            ' No exception on failure and the match ignores case; a name that is not
            ' assembly-qualified is searched only in the calling assembly and mscorlib.
            Dim objectType As Type = Type.GetType(typeName, False, True)

            If objectType Is Nothing Then
                Return Nothing
            End If

            Dim graphicalObject As IGraphicalObject = Nothing

            Try
                ' A failing constructor arrives wrapped in a TargetInvocationException, so its
                ' inner exception is logged. A type that does not implement IGraphicalObject fails
                ' the cast and is logged too, and both cases return Nothing.
                graphicalObject = CType(Activator.CreateInstance(objectType), IGraphicalObject)
            Catch ex As Reflection.TargetInvocationException
                ErrorManager.LogError(ex.InnerException)
            Catch ex As Exception
                ErrorManager.LogError(ex)
            End Try

            Return graphicalObject
        End Function

        ''' <summary>
        ''' Merge a specified toolbox to this toolbox.
        ''' </summary>
        ''' <param name="toolbox">The toolbox to merge.</param>
        ''' <remarks></remarks>
        Public Sub Merge(toolbox As Toolbox)
            For Each group As ToolboxGroup In toolbox.Groups
                ' Groups are matched by name ignoring case, so "Logic" and "LOGIC" end up in one
                ' group.
                Dim groupInstance As ToolboxGroup = Groups.FirstOrDefault(Function(tmp) String.Equals(tmp.Name, group.Name, StringComparison.InvariantCultureIgnoreCase))

                If groupInstance Is Nothing Then
                    groupInstance = New ToolboxGroup
                    groupInstance.Name = group.Name
                    Groups.Add(groupInstance)
                End If

                For Each element As ToolboxElement In group.Elements
                    ' An element whose name already exists in the target group, ignoring case, is
                    ' skipped; the name in this group wins.
                    If Not groupInstance.Elements.Exists(Function(tmp) String.Equals(tmp.Name, element.Name, StringComparison.InvariantCultureIgnoreCase)) Then
                        Dim elementInstance As New ToolboxElement
                        elementInstance.Type = element.Type
                        elementInstance.Name = element.Name
                        ' A fresh prototype is created instead of sharing the source's instance.
                        ' Unlike loading, a constructor failure here is not caught.
                        elementInstance.BaseInstance = DirectCast(Activator.CreateInstance(elementInstance.Type), IGraphicalObject)
                        ' The image comes from this toolbox's own flag and cache, and exported
                        ' ports are renamed only after the duplicate check has passed.
                        AssignElementImage(elementInstance)
                        groupInstance.Elements.Add(elementInstance)
                    End If
                Next

                groupInstance.Elements.Sort(Function(elementA, elementB) String.Compare(elementA.Name, elementB.Name, True))
            Next

            ' Groups added during the merge are appended, so the whole list is sorted again.
            Groups.Sort(Function(groupA, groupB) String.Compare(groupA.Name, groupB.Name, True))
        End Sub

#End Region

    End Class
End Namespace
