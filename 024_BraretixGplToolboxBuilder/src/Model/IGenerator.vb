Imports System.Xml

Namespace Model

  ''' <summary>
  ''' Contract for a generator that lays out a component project and fills in its XML files. The XML
  ''' members write into the node or writer the caller passes in rather than returning new content.
  ''' </summary>
  Public Interface IGenerator

    ''' <summary>
    ''' Create the structure in which the project and the methods and events snippets are going to be 
    ''' </summary>
    Sub GenerateStructure(ByVal builder As Builder, ByVal path As String)


    ''' <summary>
    ''' Write the XML section which describe the project in the xml files
    ''' </summary>
    Sub WriteProjectInfo(ByVal node As XmlNode)

    ''' <summary>
    ''' Write the toolbox.xml for the component
    ''' </summary>
    Sub WriteToolBox(ByVal componentNameSpace As String, ByVal componentAssemblyName As String, ByVal toolBox As XmlWriter)

    ''' <summary>
    ''' Update the ResX file language to be english in UI
    ''' </summary>
    ''' <param name="node">Xml node of ResX file</param>
    Sub UpdateResXFile(ByVal node As XmlNode)

    ''' <summary>
    ''' Get the resource designer file path (ResX.Designer.vb for Visual Basic.Net, ResX.Designer.cs for C#)
    ''' </summary>
    Function GetResourceDesigner() As String


  End Interface


End Namespace
