' Finds, creates, updates and removes device templates in an LNS network, reached through the
' entity given to the constructor, and adjusts a template's network variables from XML. Adds and
' updates are done by LnsObjectCreationInfo objects set up with a transaction, an optional main
' method such as "Add" or "Remove", an "Import" call with an external interface (.xif) path, and,
' for adds, a "Remove" cancel step. Before an import, CheckExternalInterfaceFile deletes the .xfo
' and .xfb files next to the .xif and rebuilds the .xfb with the XIF32BIN tool. GetDeviceTemplate
' with a ProgramIdInfoPlus is the main entry point. It looks the template up by program ID,
' searches the import directory for a .xif when needed, and then adds a template or, after asking
' the plugin, updates the one it found. Templates added through AddDeviceTemplate(info) then get
' names and types changed from XML.
Imports System.IO
Imports Braretix.Network.Data.Lon
Imports Braretix.Shared.Runtime
Imports Braretix.Shared.Xml
Imports Echelon.LNS.Interop
Imports System.Xml

Namespace Lon.Lns
''' <summary>
''' Represents a class used to manage the DeviceTemplateCollection of the LNS network
''' </summary>
Public Class LnsDeviceTemplateManager
    ''' <summary>
    ''' The entity given at construction. Most members cast Entity.Network to LnsNetwork, so that
    ''' cast must succeed or those calls throw InvalidCastException.
    ''' </summary>
    Private m_Entity As Entity

    Private Const WindowClose As Integer = &H10

    Private ReadOnly Property Entity() As Entity
        Get
            Return Me.m_Entity
        End Get
    End Property

    ''' <summary>
    ''' Initialize a new instance of the LnsDeviceTemplateManager
    ''' </summary>
    ''' <param name="parentEntity">The parent entity</param>
    Public Sub New(ByVal parentEntity As Entity)
        ' There is no null check. A Nothing entity only fails when a method first dereferences
        ' Entity.
        Me.m_Entity = parentEntity
    End Sub

    ''' <summary>
    ''' Runs a prepared creation info against the interop DeviceTemplates collection and wraps the
    ''' result. It returns Nothing when AddTo yields Nothing. Otherwise the wrapper is registered
    ''' with the network and customized from the stored XML for its program ID. RemoveDeviceTemplate
    ''' also sends its "Remove" request through this overload.
    ''' </summary>
    Public Function AddDeviceTemplate(ByVal info As LnsObjectCreationInfo) As LnsDeviceTemplate
        ' The collection is reached through the network's interop TemplateLibrary. AddTo's result
        ' must be an LcaDeviceTemplate or Nothing, otherwise CType throws.
        Dim lcaTemplate As LcaDeviceTemplate = CType(info.AddTo(CType(CType(Me.Entity.Network, LnsNetwork).LnsInteropSystem.TemplateLibrary, LcaTemplateLibrary).DeviceTemplates), LcaDeviceTemplate)

        If lcaTemplate Is Nothing Then
            Return Nothing
        Else
            Dim deviceTemplate As New LnsDeviceTemplate(CType(Me.Entity, LnsNetwork), lcaTemplate)

            ' The GetDeviceTemplate lookups only scan the network's DeviceTemplates collection, so
            ' registering the wrapper there is what makes it findable.
            CType(Me.Entity.Network, LnsNetwork).DeviceTemplates.Add(deviceTemplate)
            ' The customization XML is looked up by the template's ProgramId. When there is none,
            ' the template stays as imported.
            CustomizeDeviceTemplate(deviceTemplate)

            Return deviceTemplate
        End If
    End Function

    ''' <summary>
    ''' Imports or refreshes the template from xifPath, then applies the given xml text instead of
    ''' the stored XML. Empty xml leaves the template as imported.
    ''' </summary>
    Public Function AddDeviceTemplate(ByVal xml As String, ByVal xifPath As String, ByVal templateName As String) As LnsDeviceTemplate
        Dim loadedtemplate As LnsDeviceTemplate = Me.AddDeviceTemplate(xifPath, templateName)

        CustomizeDeviceTemplate(loadedtemplate, xml)

        Return loadedtemplate
    End Function

    ''' <summary>
    ''' Adds a new template for a program ID whose ExternalInterfaceFile already holds the .xif path
    ''' without its extension. It returns Nothing when the program ID or that path is missing.
    ''' Cancellation is rethrown. Any other failure inside the Try is logged and gives Nothing.
    ''' </summary>
    Public Function AddDeviceTemplate(ByVal programId As ProgramIdInfoPlus, ByVal plugin As Plugin.PluginInfo) As LnsDeviceTemplate
        If programId Is Nothing OrElse String.IsNullOrEmpty(programId.ExternalInterfaceFile) Then
            Return Nothing
        End If

        ' This path has no extension: CheckExternalInterfaceFile appends ".xif" to it, and
        ' GetExternalInterfaceFile stores it stripped. "Import" receives it in that extensionless
        ' form.
        Dim xifFile As String = programId.ExternalInterfaceFile

        Dim info As LnsObjectCreationInfo = Nothing
        ' plugin must not be Nothing, because its ManufacturerName is read here, before the Try.
        ' That name prefixes a derived template name.
        Dim newDeviceTemplateName As String = Me.GetDeviceTemplateName(programId, xifFile, plugin.ManufacturerName)
        Dim template As LnsDeviceTemplate = Nothing

        info = New LnsObjectCreationInfo(Me.Entity, String.Format("Adding the device template '{0}' with the xif '{1}'", newDeviceTemplateName, Path.GetFileNameWithoutExtension(xifFile)))
        info.WithTransaction = True
        info.ContinuesInCaseError = False
        info.MainMethodName = "Add"
        ' Name and Index are the arguments for the collection's "Add". "Import" is then run on the
        ' new object with the .xif path. "Remove" with the same name is registered as the cancel
        ' step.
        info.AddMainMethodArgument("Name", newDeviceTemplateName)
        info.AddMainMethodArgument("Index", CShort(1))
        info.AddNewObjectMethod("Import", xifFile)
        info.CancelMethodName = "Remove"
        info.CancelMethodArguments = New Object() {newDeviceTemplateName}

        ' This runs before the Try, so a missing .xif throws ArgumentException to the caller
        ' instead of being logged. It also makes sure a fresh .xfb exists before the import.
        Me.CheckExternalInterfaceFile(programId, plugin)

        ' The plugin receives the operation's progress events. Finally detaches the handler on
        ' every exit path, so the info keeps no reference to the plugin afterwards.
        AddHandler info.ProcessingEvent, AddressOf plugin.OnProcessingEvent

        Try
            template = Me.AddDeviceTemplate(info)
        Catch ex As OperationCanceledException
            RemoveHandler info.ProcessingEvent, AddressOf plugin.OnProcessingEvent
            Throw
        Catch ex As Exception
            ErrorManager.LogError(New Exception(String.Format("While adding device template '{0}', an error occured. The error was:", programId.DeviceTemplateName), ex))
        Finally
            RemoveHandler info.ProcessingEvent, AddressOf plugin.OnProcessingEvent
        End Try

        Return template
    End Function

    ''' <summary>
    ''' Imports a .xif given by its full path. The program ID is read from the file through the
    ''' interop system. With no template for that ID, a new one is created. Otherwise the existing
    ''' interop template is re-imported and its wrapper is fetched again.
    ''' </summary>
    Public Function AddDeviceTemplate(ByVal xifFilePath As String, ByVal templateName As String) As LnsDeviceTemplate
        Dim programmId As String = Nothing
        Try
            programmId = CType(CType(Me.Entity.Network, LnsNetwork).LnsInteropSystem.GetProgramId(xifFilePath), String)
        Catch ex As System.Runtime.InteropServices.COMException
            ' Any COM failure from GetProgramId is turned into FileNotFoundException, carrying the
            ' COM message and the path.
            Throw New FileNotFoundException(ex.Message, xifFilePath)
        End Try

        ' The lookup is done by LnsNetwork, keyed by the program ID string read from the file.
        Dim deviceTemplate As LnsDeviceTemplate = CType(CType(Me.Entity.Network, LnsNetwork).GetDeviceTemplate(programmId), LnsDeviceTemplate)

        ' This overload of CheckExternalInterfaceFile takes the full path including ".xif". It
        ' throws when the file is missing.
        Me.CheckExternalInterfaceFile(xifFilePath)

        If deviceTemplate Is Nothing Then
            If String.IsNullOrEmpty(templateName) Then
                ' For example, "C:\Imports\Valve.xif" gives the template name "Valve".
                templateName = IO.Path.GetFileNameWithoutExtension(xifFilePath)
            End If

            ' This info is built on Entity.Network and passed to LnsNetwork.AddDeviceTemplate, not
            ' to this class's AddDeviceTemplate(info) overload.
            Dim createInfo As New LnsObjectCreationInfo(CType(Me.Entity.Network, Entity), "Add device template")
            createInfo.WithTransaction = True
            createInfo.ContinuesInCaseError = False
            createInfo.MainMethodName = "Add"
            createInfo.AddMainMethodArgument("Name", templateName)
            createInfo.AddMainMethodArgument("Index", CShort(1))
            createInfo.AddNewObjectMethod("Import", xifFilePath)
            createInfo.CancelMethodName = "Remove"
            createInfo.CancelMethodArguments = New Object() {templateName}

            deviceTemplate = CType(CType(Me.Entity.Network, LnsNetwork).AddDeviceTemplate(createInfo), LnsDeviceTemplate)
        Else
            ' There is no main method here, only "Import" on the existing object, so the template
            ' keeps its name.
            Dim updateInfo = New LnsObjectCreationInfo(Me.Entity, String.Format("Updating the device template '{0}' with the xif '{1}'", deviceTemplate.Name, Path.GetFileNameWithoutExtension(xifFilePath)))
            updateInfo.WithTransaction = True
            updateInfo.ContinuesInCaseError = False
            updateInfo.AddNewObjectMethod("Import", xifFilePath)

            Try
                updateInfo.Update(CType(deviceTemplate.LnsInteropDeviceTemplate, LcaDeviceTemplate))
                ' After the re-import, the cached wrappers are rebuilt and the template is looked
                ' up again. The caller therefore gets the object from the rebuilt collection, not
                ' the wrapper read before the update.
                CType(Me.Entity.Network, LnsNetwork).DeviceTemplates.Reinitialize()
                deviceTemplate = CType(CType(Me.Entity.Network, LnsNetwork).GetDeviceTemplate(programmId), LnsDeviceTemplate)
            Catch ex As Exception
                Throw
            End Try
        End If

        Return deviceTemplate
    End Function

    ''' <summary>
    ''' The stored XML comes from LonXmlDeviceTemplateManager, keyed by program ID.
    ''' </summary>
    Private Sub CustomizeDeviceTemplate(ByVal template As LnsDeviceTemplate)
        Me.CustomizeDeviceTemplate(template, LonXmlDeviceTemplateManager.GetTemplate(template.ProgramId))
    End Sub

    ''' <summary>
    ''' Parses the XML, renames each NV element that has a displayName, then changes the type of
    ''' each NV whose fullTypeName contains "UNVT" or whose cpFullTypeName contains "UCPT".
    ''' Malformed text makes LoadXml throw an XmlException, which is not caught here.
    ''' </summary>
    Private Sub CustomizeDeviceTemplate(ByVal template As LnsDeviceTemplate, ByVal documentText As String)
        If String.IsNullOrEmpty(documentText) Then
            Exit Sub
        End If

        Dim xmlDoc As New XmlDocument()
        xmlDoc.LoadXml(documentText)

        Me.RenameNetworkVariables(template, xmlDoc.SelectNodes("//NV"))
        Me.ChangeNetworkVariableUnvtTypes(template, xmlDoc.SelectNodes("//NV[contains(@fullTypeName,'UNVT') or contains(@cpFullTypeName, 'UCPT')]"))
    End Sub

    ''' <summary>
    ''' Requires the .xif to exist. If its .xfb is missing, the .xfb is rebuilt first, and then
    ''' xifPath is imported into the interop template. Import errors are only written to the
    ''' console.
    ''' </summary>
    Private Sub UpdateConfigurationPropertyValues(ByVal xifPath As String, ByVal template As LnsDeviceTemplate)
        If Not File.Exists(xifPath) Then
            Throw New Exception("Null xif path error")
        End If

        ' ChangeExtension replaces the extension, so "D:\x\Valve.xif" becomes "D:\x\Valve.xfb".
        Dim xifbPath As String = Path.ChangeExtension(xifPath, "xfb")

        If (Not File.Exists(xifbPath)) Then
            CheckExternalInterfaceFile(xifPath)
        End If

        Try
            template.LnsInteropDeviceTemplate.Import(xifPath)
        Catch ex As Exception
            Console.WriteLine(ex.ToString())
        End Try
    End Sub

    ''' <summary>
    ''' Builds a TypeFormatInfo from an NV element's attributes. If its FormatName differs from the
    ''' network variable's current one, the new type is written into the configuration property
    ''' nvType. CInt throws when the typeIndex text is not numeric.
    ''' </summary>
    Private Sub SetNetworkVariableType(ByVal xmlNode As XmlElement, ByVal nv As LnsNetworkVariable, ByVal nvType As LnsConfigurationProperty)
        Dim typeName As String = XmlTools.GetAttributeValue("fullTypeName", xmlNode)
        Dim typeIndex As Integer = CInt(XmlTools.GetAttributeValue("typeIndex", xmlNode))
        Dim nvFormat As TypeFormatInfo = Nothing

        ' Names that contain "]." or start with SNVT or SCPT are built from the name alone. Any
        ' other name also needs typeProgramId and typeScope.
        If typeName.Contains("].") OrElse typeName.StartsWith("SNVT") OrElse typeName.StartsWith("SCPT") Then
            'SNVT
            nvFormat = New TypeFormatInfo(typeName)
        Else
            'UNVT
            Dim programId As String = XmlTools.GetAttributeValue("typeProgramId", xmlNode)
            ' typeScope holds the integer value of the Drf.FileScope enum, and it is cast straight
            ' to that enum.
            Dim scope As Drf.FileScope = CType(CInt(XmlTools.GetAttributeValue("typeScope", xmlNode)), Drf.FileScope)

            nvFormat = New TypeFormatInfo(typeName, scope, New ProgramIdInfo(programId))
        End If

        If nvFormat Is Nothing Then
            Throw New Exception(String.Format("Xml nv ({1}) node contains a wrong nv type info: {0}", typeName, nv.ProgrammaticName))
        End If

        ' This is a case-sensitive string comparison. Equal names mean the type is already right,
        ' so nothing is written.
        If nv.Format.FormatName.Equals(nvFormat.FormatName) Then
            Exit Sub
        End If

        Try
            Me.SetnvTypeValue(nvType, nvFormat)
        Catch ex As Exception
            Throw
        End Try
    End Sub

    ''' <summary>
    ''' Writes a full type description into cp's structured value: program ID, scope, category,
    ''' index, scaling factors and length. It then copies the composed root value into cp.Value and
    ''' saves it. Exceptions from the field writes propagate. Exceptions from the final assignment
    ''' and Save are only printed.
    ''' </summary>
    Private Sub SetnvTypeValue(ByVal cp As ConfigurationProperty, ByVal newformat As TypeFormatInfo)
        ' The colon-separated program ID text gets the configured field separator. For example,
        ' "A:B:C" becomes "A.B.C" when FieldSeparator is ".".
        cp.Format.TypeRootNode.GetNodeFromPath("type_program_ID").Value = newformat.ProgramId.ToString(newformat.Scope, True).Replace(":", Drf.DrfManager.Options.FieldSeparator)
        cp.Format.TypeRootNode.Nodes("type_scope").Value = newformat.Scope
        cp.Format.TypeRootNode.Nodes("type_category").Value = newformat.TypeRootNode.NodeInfo.Type
        cp.Format.TypeRootNode.Nodes("type_index").Value = newformat.TypeRootNode.NodeInfo.TypeIndex

        ' Scalar types copy their A, B and C scale factors. Any other type gets the fixed factors
        ' a=1, b=0 and c=0.
        If (TypeOf newformat.TypeRootNode Is Drf.ScalarTreeNode) Then
            Dim scale As Drf.ScaleInfo = CType(newformat.TypeRootNode, Drf.ScalarTreeNode).Scale
            cp.Format.TypeRootNode.Nodes("scaling_factor_a").Value = scale.ScaleA
            cp.Format.TypeRootNode.Nodes("scaling_factor_b").Value = scale.ScaleB
            cp.Format.TypeRootNode.Nodes("scaling_factor_c").Value = scale.ScaleC
        Else
            cp.Format.TypeRootNode.Nodes("scaling_factor_a").Value = 1
            cp.Format.TypeRootNode.Nodes("scaling_factor_b").Value = 0
            cp.Format.TypeRootNode.Nodes("scaling_factor_c").Value = 0
        End If

        cp.Format.TypeRootNode.Nodes("type_length").Value = newformat.TypeRootNode.NodeInfo.Size
        Try
            ' A failure here is only printed to the console, so the caller carries on as if the
            ' save succeeded.
            cp.Value = cp.Format.TypeRootNode.Value
            cp.Save()
        Catch ex As Exception
            Console.WriteLine(ex.ToString)
        End Try
    End Sub


    ''' <summary>
    ''' For each NV element with a non-empty displayName, renames the matching network variable.
    ''' Each failure, such as a name that is not found, is logged in the background, and the loop
    ''' goes on with the next node.
    ''' </summary>
    Private Sub RenameNetworkVariables(ByVal template As LnsDeviceTemplate, ByVal nvNodes As XmlNodeList)
        For Each xmlNode As XmlNode In nvNodes
            ' The NV's grandparent element names its LonMark object. An empty name there means a
            ' network variable outside any LonMark object.
            Dim lmName As String = XmlTools.GetAttributeValue("name", xmlNode.ParentNode.ParentNode)
            Dim nvName As String = XmlTools.GetAttributeValue("name", xmlNode)
            Dim displayName As String = XmlTools.GetAttributeValue("displayName", xmlNode)

            Try
                'Rename NV
                If Not String.IsNullOrEmpty(displayName) Then
                    If String.IsNullOrEmpty(lmName) Then
                        'non LonMark nv (nc for example)
                        template.NetworkVariables(nvName).Name = displayName
                    Else
                        'LonMark nv
                        template.LonMarkObjects(lmName).NetworkVariables(nvName).Name = displayName
                    End If
                End If
            Catch ex As Exception
                ErrorManager.LogErrorBackgroundOnly(New Exception(String.Format("Unable to rename {0}\{1}.", lmName, nvName), ex))
            End Try
        Next
    End Sub

    ''' <summary>
    ''' The type name comes from fullTypeName, or from cpFullTypeName when that is empty. Nodes with
    ''' neither are skipped. The format is switched to default SI or US units and applied with
    ''' ChangeFormat. Failures are logged per node.
    ''' </summary>
    Private Sub ChangeNetworkVariableUnvtTypes(ByVal template As LnsDeviceTemplate, ByVal nvNodes As XmlNodeList)
        For Each xmlNode As XmlNode In nvNodes
            Dim lmName As String = XmlTools.GetAttributeValue("name", xmlNode.ParentNode.ParentNode)
            Dim nvName As String = XmlTools.GetAttributeValue("name", xmlNode)

            Dim typeName As String = XmlTools.GetAttributeValue("fullTypeName", xmlNode, String.Empty)

            If String.IsNullOrEmpty(typeName) Then
                typeName = XmlTools.GetAttributeValue("cpFullTypeName", xmlNode, String.Empty)
            End If

            If String.IsNullOrEmpty(typeName) Then
                Continue For
            End If

            Try
                Dim typeformat As New TypeFormatInfo(typeName)
                ' CurrentRegion follows the user's regional settings. A metric region selects SI
                ' units, and any other region selects US units.
                If Globalization.RegionInfo.CurrentRegion.IsMetric Then
                    typeformat.ChangeToDefaultSI()
                Else
                    typeformat.ChangeToDefaultUS()
                End If

                'Change nv type
                If String.IsNullOrEmpty(lmName) Then
                    'non LonMark nv (nc for example)
                    template.NetworkVariables(nvName).ChangeFormat(typeformat, True)
                Else
                    'LonMark nv
                    template.LonMarkObjects(lmName).NetworkVariables(nvName).ChangeFormat(typeformat, True)
                End If

            Catch ex As Exception
                ErrorManager.LogErrorBackgroundOnly(New Exception(String.Format("Unable to change format {0}\{1}:{2}.", lmName, nvName, typeName), ex))
            End Try
        Next
    End Sub

    ''' <summary>
    ''' Looks up the template for a program ID and, as asked, creates or refreshes it. A found
    ''' template is returned at once when update is False. Nothing is returned when none exists and
    ''' create is False. A found template whose interop XifPath is empty is returned unchanged.
    ''' Otherwise the .xif is located, and the template is added or updated unless its recorded .xif
    ''' is the same file.
    ''' </summary>
    Public Function GetDeviceTemplate(ByVal programId As ProgramIdInfoPlus, ByVal update As Boolean, ByVal create As Boolean, ByVal owner As Plugin.PluginInfo) As LnsDeviceTemplate
        Dim deviceTemplate As LnsDeviceTemplate = Nothing

        'When a Io-DeviceTemplate is empty, the programId seems to exist.
        'We have to delete this IO-Template, so reinitialize the network object (IO).
        For Each existingTemplate As LnsDeviceTemplate In CType(Me.Entity.Network, LnsNetwork).DeviceTemplates
            If existingTemplate.ProgramId.Equals(programId) Then
                ' When the interop template's Interface property reports the object as deleted,
                ' the collection is rebuilt and the whole lookup restarts on it. The Return
                ' abandons the loop over the old collection.
                If Plugin.CommandAgent.IsLnsObjectDeleted(existingTemplate.LnsInteropDeviceTemplate, "Interface", Reflection.BindingFlags.GetProperty) Then
                    CType(Me.Entity.Network, LnsNetwork).DeviceTemplates.Reinitialize()
                    Return Me.GetDeviceTemplate(programId, update, create, owner)
                Else
                    deviceTemplate = existingTemplate

                    If Not update Then
                        Return deviceTemplate
                    Else
                        ' With update set, the loop stops at the first match and the template is
                        ' kept for the checks below.
                        Exit For
                    End If
                End If
            End If
        Next

        Dim lnsinteropDeviceTemplatepath As String = String.Empty

        If deviceTemplate Is Nothing Then
            If Not create Then
                Return Nothing
            End If
        Else
            ' XifPath records the file the interop template was imported from. An empty value
            ' leaves nothing to compare, so the template is returned as is.
            lnsinteropDeviceTemplatepath = deviceTemplate.LnsInteropDeviceTemplate.XifPath
            If String.IsNullOrEmpty(lnsinteropDeviceTemplatepath) Then
                Return deviceTemplate
            End If
        End If

        Dim importfilePath As String = programId.ExternalInterfaceFile

        ' The directory is only searched when no path is known and no earlier search failed.
        ' GetExternalInterfaceFile sets ExternalInterfaceFileNotFound when it finds nothing, so
        ' later calls skip the scan.
        If (String.IsNullOrEmpty(importfilePath) = True AndAlso programId.ExternalInterfaceFileNotFound = False) Then
            importfilePath = GetExternalInterfaceFile(programId, owner)
            programId.ExternalInterfaceFile = importfilePath
        End If

        If (String.IsNullOrEmpty(importfilePath) = False) Then
            ' Both paths are lower-cased before comparing, so "C:\Imp\Valve" and "c:\imp\valve"
            ' count as the same file.
            If (String.IsNullOrEmpty(lnsinteropDeviceTemplatepath) = False AndAlso importfilePath.ToLower().Equals(lnsinteropDeviceTemplatepath.ToLower())) Then
                'The xif of the program id is the same as the xif of the template
                Return deviceTemplate
            Else
                If deviceTemplate Is Nothing Then
                    deviceTemplate = AddDeviceTemplate(programId, owner)
                Else
                    ' owner must be a DevicePluginInfo here, or CType throws. The program ID's
                    ' stored answer is copied into the plugin's question args so an earlier Yes or
                    ' No is reused.
                    CType(owner, Plugin.DevicePluginInfo).ProgramIdQuestionArgs = programId.UpdateTemplateQuestionResult
                    UpdateDeviceTemplate(programId, deviceTemplate, CType(owner, Plugin.DevicePluginInfo))
                End If
            End If
        Else
            ' The failure is logged, but the template found earlier, or Nothing, is still
            ' returned.
            ErrorManager.LogError(New Exception(String.Format("Unable to find the XIF file for the PID {0} in folder {1}.", programId.ToString(Drf.FileScope.ManufacturerDeviceClassSubclassAndModel, True), LnsNetwork.GetLNSImportDirectory)))
        End If

        Return deviceTemplate
    End Function

    ''' <summary>
    ''' Scans the network's templates with an exact, case-sensitive string match on
    ''' ProgramId.ProgramId. The first match wins, and Nothing is returned when there is none.
    ''' </summary>
    Public Function GetDeviceTemplate(ByVal programId As String) As LnsDeviceTemplate
        For Each existingTemplate As LnsDeviceTemplate In CType(Me.Entity.Network, LnsNetwork).DeviceTemplates
            If existingTemplate.ProgramId.ProgramId.Equals(programId) Then
                Return existingTemplate
            End If
        Next

        Return Nothing
    End Function

    ''' <summary>
    ''' The base name is programId.DeviceTemplateName, or, when that is empty, the prefix, a space
    ''' and the .xif file name. "_1", "_2" and so on are appended while the name is taken. For
    ''' example, if "Mfr Valve" and "Mfr Valve_1" exist, the result is "Mfr Valve_2".
    ''' </summary>
    Private Function GetDeviceTemplateName(ByVal programId As ProgramIdInfoPlus, ByVal xifFile As String, ByVal prefix As String) As String
        Dim newDeviceTemplateName As String = String.Empty

        If String.IsNullOrEmpty(programId.DeviceTemplateName) Then
            newDeviceTemplateName = prefix & " " & Path.GetFileNameWithoutExtension(xifFile)
        Else
            newDeviceTemplateName = programId.DeviceTemplateName
        End If

        Dim loopCount As Integer = 0
        Dim suffix As String = String.Empty

        While CType(Me.Entity.Network, LnsNetwork).DeviceTemplates.Contains(newDeviceTemplateName & suffix, True)
            loopCount = loopCount + 1
            suffix = "_" & loopCount
        End While

        Return newDeviceTemplateName & suffix
    End Function

    ''' <summary>
    ''' Re-imports the program ID's .xif into an existing template. It exits early for missing
    ''' inputs, for the plugin's NoToAll, or for a stored No. Without YesToAll or a stored Yes, it
    ''' asks through the plugin and goes on only for Yes or YesToAll. Success sets
    ''' owner.DeviceTemplateUpdated.
    ''' </summary>
    Public Sub UpdateDeviceTemplate(ByVal programId As ProgramIdInfoPlus, ByVal template As LnsDeviceTemplate, ByVal owner As Plugin.DevicePluginInfo)
        If programId Is Nothing OrElse String.IsNullOrEmpty(programId.ExternalInterfaceFile) Then
            Exit Sub
        End If
        If template Is Nothing Then
            Exit Sub
        End If

        ' owner.ProgramIdQuestionArgs is dereferenced here, so it must not be Nothing.
        If owner.UpdateTemplateNoToAll OrElse owner.ProgramIdQuestionArgs.Result = QuestionResults.No Then
            Exit Sub
        End If

        Dim xifFile As String = programId.ExternalInterfaceFile
        Dim templateName As String = template.Name

        If Not owner.UpdateTemplateYesToAll AndAlso Not owner.ProgramIdQuestionArgs.Result = QuestionResults.Yes Then
            'Ask the user if the template has to be updated because the file contains a more recent xif
            With owner.ProgramIdQuestionArgs
                ' The message uses the interop template's recorded XifPath and the newly found
                ' path.
                .Message = String.Format("The device template {0} was created by using the xif file '{1}' and a more recent xif file '{2}' was found.", templateName, template.LnsInteropDeviceTemplate.XifPath, xifFile)
            End With

            Dim queryEventArgs As New QueryProcessingEventArgs(owner, owner.ProgramIdQuestionArgs)

            ' The plugin's handler answers through the event args, and the answer's Result decides
            ' whether the update goes on.
            owner.OnQueryProcessingEvent(Me, queryEventArgs)

            Select Case queryEventArgs.QuestionResult.Result
                Case QuestionResults.Yes, QuestionResults.YesToAll
                    ' nop
                Case Else
                    Exit Sub
            End Select
        End If

        Dim info As LnsObjectCreationInfo = New LnsObjectCreationInfo(Me.Entity, String.Format("Updating the device template '{0}' with the xif '{1}'", templateName, Path.GetFileNameWithoutExtension(xifFile)))
        info.WithTransaction = True
        info.ContinuesInCaseError = False
        ' There is no main method, only "Import" on the existing interop template, so the
        ' template's name is unchanged.
        info.AddNewObjectMethod("Import", xifFile)

        ' This runs before the Try, so a missing .xif throws ArgumentException to the caller
        ' instead of being logged.
        Me.CheckExternalInterfaceFile(programId, owner)

        AddHandler info.ProcessingEvent, AddressOf owner.OnProcessingEvent

        ' Only cancellation is thrown from this method. Other import errors are logged and not
        ' rethrown, so the loop over the remaining plugins continues.
        Try
            info.Update(template.LnsInteropDeviceTemplate)
        Catch ex As OperationCanceledException
            RemoveHandler info.ProcessingEvent, AddressOf owner.OnProcessingEvent
            Throw
        Catch ex As Exception
            'Continue with other plugins...
            ErrorManager.LogError(New Exception(String.Format("While updating device template '{0}', an error occured. The error was:", templateName), ex))
            ' Finally still detaches the handler, and DeviceTemplateUpdated is left unchanged.
            Exit Sub
        Finally
            RemoveHandler info.ProcessingEvent, AddressOf owner.OnProcessingEvent
        End Try

        'Set the status on True to indicate that the template was updated.
        owner.DeviceTemplateUpdated = True
    End Sub

    ''' <summary>
    ''' Sends a creation info whose main method is "Remove", with the template name as Index,
    ''' through AddDeviceTemplate(info). The returned value is discarded.
    ''' </summary>
    Public Sub RemoveDeviceTemplate(ByVal templateName As String)
        Dim info As New LnsObjectCreationInfo(Me.Entity, "Remove template")
        info.WithTransaction = True
        info.ContinuesInCaseError = False
        info.MainMethodName = "Remove"
        info.AddMainMethodArgument("Index", templateName)

        Me.AddDeviceTemplate(info)
    End Sub

    ''' <summary>
    ''' Returns the .xif path without its extension for a program ID. It returns "" if an earlier
    ''' search failed, and the stored path if one is set. Otherwise it searches every subfolder of
    ''' the import directory for .xif files containing the program ID text. No match marks the
    ''' program ID as not found. One match is returned. With several matches, the file with the
    ''' latest write time wins. A found path is not stored here.
    ''' </summary>
    Public Shared Function GetExternalInterfaceFile(ByVal programId As ProgramIdInfoPlus, ByVal plugin As Plugin.PluginInfo) As String
        'for newer versions of the xif compiler the program id is automatically generated during xif compilation, so 
        'there may be more than one xif with the same program id. If this is the case we have to use the xif lastwrite date.
        '(more recent is better!)
        If programId.ExternalInterfaceFileNotFound Then
            Return String.Empty
        End If
        If String.IsNullOrEmpty(programId.ExternalInterfaceFile) = False Then
            Return programId.ExternalInterfaceFile
        End If
        Dim importDirectory As String = LnsNetwork.GetLNSImportDirectory
        ' ignoreCase is False, so the program ID text must match exactly, in the scope
        ' ManufacturerDeviceClassSubclassAndModel.
        Dim files As System.Collections.ObjectModel.ReadOnlyCollection(Of String) = My.Computer.FileSystem.FindInFiles(importDirectory, programId.ToString(Drf.FileScope.ManufacturerDeviceClassSubclassAndModel, True), False, FileIO.SearchOption.SearchAllSubDirectories, "*.xif")
        Select Case files.Count
            Case 0
                programId.ExternalInterfaceFileNotFound = True
            Case 1
                Return GetFileNameWithoutExtension(files(0), "xif")
            Case Is > 1
                Dim xifFile As String = String.Empty
                Dim lastWriteDate As DateTime
                For Each fileName In files
                    Dim wDate As DateTime = System.IO.File.GetLastWriteTime(fileName)
                    ' The first file is always taken, and a later file replaces it only if
                    ' strictly newer. With times t1 < t2 = t3, the second file wins.
                    If String.IsNullOrEmpty(xifFile) OrElse wDate > lastWriteDate Then
                        xifFile = fileName
                        lastWriteDate = wDate
                    End If
                Next

                Return GetFileNameWithoutExtension(xifFile, "xif")
        End Select
        Return String.Empty
    End Function

    ''' <summary>
    ''' Strips the extension only when it matches ext, case-insensitively, with or without a leading
    ''' dot. ("D:\x\Valve.XIF", "xif") gives "D:\x\Valve". "Valve.txt" is returned unchanged. An
    ''' empty input gives "".
    ''' </summary>
    Private Shared Function GetFileNameWithoutExtension(ByVal filePath As String, ByVal ext As String) As String
        If String.IsNullOrEmpty(filePath) OrElse String.IsNullOrEmpty(ext) Then
            Return String.Empty
        End If
        If Not filePath.ToLower().EndsWith("." & ext.ToLower().Replace(".", String.Empty)) Then
            Return filePath
        Else
            Return Path.Combine(Path.GetDirectoryName(filePath), Path.GetFileNameWithoutExtension(filePath))
        End If
    End Function

    ''' <summary>
    ''' If an Interface (xfo) file exists, the program will not find the interfaces and throw an exception.
    ''' Before we can import an xif file (and create the DeviceTemplate) we have to delete all the existing
    ''' interface files. If an interface file is in the Application folder everything will work smoothly.
    ''' </summary>
    ''' <param name="file">The xif file we want to check</param>
    ''' <return>True if all goes well.</return>
    ''' <remarks></remarks>
    Public Function CheckExternalInterfaceFile(ByVal file As String) As Boolean
        Try
            ' The argument must be the full path including ".xif". The ArgumentException is logged
            ' and rethrown by the outer Catch.
            If Not My.Computer.FileSystem.FileExists(file) Then
                Throw New ArgumentException("The xif file was not found: " & file)
            End If

            Dim xfoPath As String = Path.ChangeExtension(file, "xfo")
            Dim xfbPath As String = IO.Path.ChangeExtension(file, "xfb")

            ' Old .xfo and .xfb files next to the .xif are deleted so the tool writes its output
            ' fresh.
            If (My.Computer.FileSystem.FileExists(xfoPath)) Then
                My.Computer.FileSystem.DeleteFile(xfoPath)
            End If

            If (My.Computer.FileSystem.FileExists(xfbPath)) Then
                My.Computer.FileSystem.DeleteFile(xfbPath)
            End If

            ' The tool is XIF32BIN in the bin folder under the path from
            ' LonWorksUtils.GetLonWorksPath.
            Dim lonworksPath As String = System.IO.Path.Combine(LonWorksUtils.GetLonWorksPath, "bin\XIF32BIN")
            Dim info As New ProcessStartInfo
            Using runningProcess As New Process

                info.FileName = lonworksPath
                ' Both paths are quoted so spaces survive. For example, C:\My Files\Valve.xif
                ' gives "C:\My Files\Valve.xif" "C:\My Files\Valve.xfb".
                info.Arguments = """" & file & """ """ & System.IO.Path.ChangeExtension(file, "xfb") & """"
                info.WindowStyle = ProcessWindowStyle.Hidden
                runningProcess.StartInfo = info
                runningProcess.Start()
                ' The call blocks until the tool exits. A nonzero exit code is thrown, then logged
                ' and rethrown.
                runningProcess.WaitForExit()

                If runningProcess.ExitCode <> 0 Then
                    Throw New Exception(String.Format("The xif compiler failed for '{0}' with exit code {1}.", file, runningProcess.ExitCode))
                End If
            End Using

            System.Threading.Thread.Sleep(200)

            Return True
        Catch ocex As OperationCanceledException
            Throw
        Catch ex As Exception
            ErrorManager.LogError(ex)
            Throw
        End Try

    End Function

    ''' <summary>
    ''' Expects ExternalInterfaceFile without an extension, and does nothing if it is empty. It
    ''' throws when the .xif is missing. The rebuild is skipped if an earlier call succeeded and the
    ''' .xfb still exists.
    ''' </summary>
    Public Sub CheckExternalInterfaceFile(ByVal programId As ProgramIdInfoPlus, ByVal plugin As Plugin.PluginInfo)
        'When a PID is analyzed and appears to be a device node, the LNSManager searches for the XIF file of the template
        'Normally the File System has to be synchronized to make sure that the xif is in.
        If programId Is Nothing OrElse String.IsNullOrEmpty(programId.ExternalInterfaceFile) Then
            Exit Sub
        End If

        Dim xifFile As String = programId.ExternalInterfaceFile

        If Not My.Computer.FileSystem.FileExists(xifFile & ".xif") Then
            Throw New ArgumentException("The xif file was not found: " & xifFile & ".xif")
        End If

        If programId.ExternalInterfaceBinaryFileLoaded AndAlso My.Computer.FileSystem.FileExists(xifFile & ".xfb") Then
            Exit Sub
        End If

        ' The flag can only become True here, because a failed rebuild throws before the
        ' assignment.
        programId.ExternalInterfaceBinaryFileLoaded = Me.CheckExternalInterfaceFile(xifFile & ".xif")
    End Sub

End Class
End Namespace
