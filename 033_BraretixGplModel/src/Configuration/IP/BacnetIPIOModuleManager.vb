Imports System.Collections.Generic
Imports System.IO
Imports System.Linq
Imports System.Reflection
Imports System.Text
Imports System.Xml

Namespace Configuration.IP
    ''' <summary>
    ''' Management class of the <see cref="BacnetIPIOModuleInfo"/>
    ''' </summary>
    Public Class BacnetIPIOModuleManager

#Region "Fields"
        ''' <summary>
        ''' Access the <see cref="BacnetIPIOModuleInfo"/>
        ''' </summary>
        Public Shared ReadOnly Property IOModules() As List(Of BacnetIPIOModuleInfo)
            Get
                Return _IOModules
            End Get
        End Property
        ''' <summary>
        ''' This list is shared and filled once by the static constructor. Callers get the same list
        ''' and can change it.
        ''' </summary>
        Private Shared _IOModules As List(Of BacnetIPIOModuleInfo) = New List(Of BacnetIPIOModuleInfo)()

        Public Const NoneModuleId As Integer = 0
#End Region

#Region "Constructors"
        ''' <summary>
        ''' Invalidate the default constructor
        ''' </summary>
        Private Sub New()
        End Sub

        ''' <summary>
        ''' Static constructor
        ''' </summary>
        Shared Sub New()
            ' Runs once, on the first use of the class. If loading throws here, every later use of
            ' the class throws a TypeInitializationException.
            ReadDefinitionFromResource()
        End Sub
#End Region

#Region "Methods"
        ''' <summary>
        ''' Read the definition file from the embedded resources
        ''' </summary>
        Private Shared Sub ReadDefinitionFromResource()
            Dim thisAssembly As Assembly = Assembly.GetExecutingAssembly()
            Dim xmlContent As String

            ' Read module definition file
            Dim resourceName As String = "BacnetIPIOModulesDefinition.xml"

            ' The resource name is the namespace of Project, a dot, then the file name. If no
            ' resource has that name, the stream is Nothing and type initialisation fails.
            Using resourceStream As Stream = thisAssembly.GetManifestResourceStream(GetType(Project).Namespace + "." + resourceName)
                Dim result(CInt(resourceStream.Length - 1)) As Byte
                resourceStream.Read(result, 0, result.Length)
                ' The file is decoded as ASCII, so it must contain only ASCII characters.
                xmlContent = Encoding.ASCII.GetString(result)
            End Using

            ReadDefinitionFromString(xmlContent)
        End Sub

        ''' <summary>
        ''' Read the definition file from the given xml string
        ''' </summary>
        ''' <param name="xmlString">The xml string</param>
        Private Shared Sub ReadDefinitionFromString(xmlString As String)
            Dim xmlDoc As XmlDocument = New XmlDocument()
            xmlDoc.LoadXml(xmlString)

            ' Finds IOModule elements at any depth. The list keeps document order, so with
            ' duplicate ids the first one in the file wins in GetModuleFromId.
            For Each node As XmlNode In xmlDoc.SelectNodes("descendant::IOModule")
                _IOModules.Add(New BacnetIPIOModuleInfo(node))
            Next
        End Sub

        ''' <summary>
        ''' Return the module information with the given id
        ''' </summary>
        Public Shared Function GetModuleFromId(moduleId As Integer) As BacnetIPIOModuleInfo
            ' Returns Nothing when no module has the id, for example NoneModuleId.
            Return IOModules.FirstOrDefault(Function(info) info.Id = moduleId)
        End Function

        ''' <summary>
        ''' Return the module information with the given model type and number
        ''' </summary>
        Public Shared Function GetModuleFromModelType(modelType As String, modelNumber As Integer) As BacnetIPIOModuleInfo
            ' Both must match: the model type, ignoring case, and a model with the given number in
            ' that module. ModelType is String.Empty, never Nothing, when the attribute is
            ' missing.
            Return IOModules.FirstOrDefault(Function(info) info.ModelType.Equals(modelType, StringComparison.InvariantCultureIgnoreCase) AndAlso info.Models.FirstOrDefault(Function(modelInfo) modelInfo.ModelNumber = modelNumber) IsNot Nothing)
        End Function

        ''' <summary>
        ''' Return the list of supported io modules for the given platform information
        ''' </summary>
        Public Shared Function GetSupportedIOModules(platform As Platforms.IP.IPPlatform, source As BacnetIPIOModuleSourceSelection) As List(Of BacnetIPIOModuleInfo)
            Dim modulesList As List(Of BacnetIPIOModuleInfo) = New List(Of BacnetIPIOModuleInfo)()
            Dim ioModuleComponent As Platforms.Common.DeviceTemplates.IIOModuleComponent = DirectCast(platform.DeviceTemplate.GetComponent(GetType(Platforms.Common.DeviceTemplates.IIOModuleComponent)), Platforms.Common.DeviceTemplates.IIOModuleComponent)

            ' A platform without an IO module component supports no modules, and the result is an
            ' empty list.
            If ioModuleComponent Is Nothing Then
                Return modulesList
            End If

            For Each moduleInfo As BacnetIPIOModuleInfo In IOModules
                If moduleInfo.Internal Then
                    ' source is a set of flags. An internal module is listed only when it is the
                    ' platform's own internal module and the Internal flag is set.
                    If ioModuleComponent.InternalModuleId = moduleInfo.Id AndAlso (source And BacnetIPIOModuleSourceSelection.Internal) = BacnetIPIOModuleSourceSelection.Internal Then
                        modulesList.Add(moduleInfo)
                    End If
                ElseIf Not ioModuleComponent.InternalOnly AndAlso (source And BacnetIPIOModuleSourceSelection.External) = BacnetIPIOModuleSourceSelection.External Then
                    modulesList.Add(moduleInfo)
                End If

            Next
            Return modulesList
        End Function
#End Region

    End Class
End Namespace
