' Lets the user choose floating output pairs read from a device for import into the project, and
' adds two columns showing each pair's close and open hardware outputs. The base selection form
' calls SetupResourceColumns to build its grid; each added column binds a callback that receives
' an IP2BacnetFloatingOutputImportInfo row and formats a hardware output name with a number built
' from the handler's module number. Before the import is applied, CheckForOverwrite asks for
' confirmation. Its wording depends on how many objects are selected and whether any of them
' already exists in the project.
Imports Braretix.Gpl.Model.Configuration
Imports Braretix.Network.Win
Imports System.Text
Imports Braretix.Gpl.Model.Configuration.Import.IP2
Imports Braretix.Gpl.Model.Configuration.Import
Imports Braretix.Gpl.Model.Configuration.IP2
Imports Braretix.Shared.Runtime

Namespace IP2
    Public Class IP2BacnetFloatingOutputImportSelectionForm
        Inherits ResourceImportSelectionForm

#Region "Contants"

        Private Const CloseOutputColumnKey As String = "closeOutput"
        Private Const OpenOutputColumnKey As String = "openOutput"

#End Region

#Region "Ctors"
        Public Sub New()
            Me.Width = 800
        End Sub

#End Region

#Region "Resource columns"

        Protected Overrides Sub SetupResourceColumns(columnDefinitions As ObjectSelectionColumnDefinitionCollection)
            ' The base columns are built first, so the close and open columns are appended after
            ' them in that order.
            MyBase.SetupResourceColumns(columnDefinitions)

            Dim closeOutputColumn As New ObjectSelectionColumnDefinition(CloseOutputColumnKey)
            With closeOutputColumn
                .Text = "Close Output"
                .PreferedWidth = 175
                .SortComparer = New GenericSelectionForm.ObjectColumnSortComparer()
                ' The cell text comes from GetDisplayableCloseOutput, called for each row of the
                ' handler's import info type rather than read from a member.
                .BindingInfos.Add(New ObjectSelectionColumnCallbackBindingInfo(Me.ImportHandler.ImportInfoType, AddressOf GetDisplayableCloseOutput))
            End With
            columnDefinitions.Add(closeOutputColumn)

            Dim openOutputColumn As New ObjectSelectionColumnDefinition(OpenOutputColumnKey)
            With openOutputColumn
                .Text = "Open Output"
                .PreferedWidth = 175
                .SortComparer = New GenericSelectionForm.ObjectColumnSortComparer()
                .BindingInfos.Add(New ObjectSelectionColumnCallbackBindingInfo(Me.ImportHandler.ImportInfoType, AddressOf GetDisplayableOpenOutput))
            End With
            columnDefinitions.Add(openOutputColumn)
        End Sub

        Private Function GetDisplayableOpenOutput(importInfo As IP2BacnetFloatingOutputImportInfo) As String
            ' The number is module number times 100 plus the output index, so module 3 with open
            ' output 2 shows as 302 after the hardware output display name. The DirectCast
            ' requires ImportHandler to be an IP2BacnetFloatingOutputImportHandler and throws
            ' InvalidCastException for any other handler.
            Dim moduleNumber = DirectCast(Me.ImportHandler, IP2BacnetFloatingOutputImportHandler).ModuleNumber * 100 + importInfo.OpenOutput
            Return $"{ResourceManager.GetResourceDisplayName(GetType(IP2BacnetHardwareOutputResource))} {moduleNumber}"
        End Function
        Private Function GetDisplayableCloseOutput(importInfo As IP2BacnetFloatingOutputImportInfo) As String
            ' Same numbering as the open output: module 3 with close output 1 gives 301.
            Dim moduleNumber = DirectCast(Me.ImportHandler, IP2BacnetFloatingOutputImportHandler).ModuleNumber * 100 + importInfo.CloseOutput
            Return $"{ResourceManager.GetResourceDisplayName(GetType(IP2BacnetHardwareOutputResource))} {moduleNumber}"
        End Function

#End Region

#Region "Form title"

        Protected Overrides Sub Form_OnLoad(sender As Object, e As EventArgs)
            MyBase.Form_OnLoad(sender, e)
            ' The title is set only on the first load, so later loads keep whatever title is
            ' already there.
            If MyBase.IsFirstLoad Then
                Me.Text = "Import Floating Pairs From Device"
            End If
        End Sub

#End Region

        Protected Overrides Function CheckForOverwrite(objects As System.Collections.Generic.List(Of IObjectImportInfo)) As Boolean
            ' An empty selection needs no confirmation, so True is returned without showing a
            ' prompt.
            If objects.Count = 0 Then
                Return True
            End If

            ' One selected object already in the project is enough to switch to the "already in
            ' the project" wording.
            Dim inProject As Boolean = objects.Any(Function(o) IsObjectInProject(o))

            Dim messageBuilder As New StringBuilder()
            ' Four messages are possible, one for each combination of single versus multiple
            ' selection and whether any object is in the project.
            If objects.Count = 1 Then
                If inProject Then
                    messageBuilder.AppendLine("The selected floating output is already in the project and")
                    messageBuilder.AppendLine("both open and close hardware outputs associated with it")
                    messageBuilder.AppendLine("will also be overriden.")
                    messageBuilder.AppendLine()
                    messageBuilder.AppendLine("Overwrite project's configuration with device configuration?")
                Else
                    messageBuilder.AppendLine("Both open and close hardware outputs associated with the selected floating output will be overriden.")
                    messageBuilder.AppendLine()
                    messageBuilder.AppendLine("Overwrite open and close hardware outputs project's configuration with device configuration?")
                End If
            Else
                If inProject Then
                    messageBuilder.AppendLine("At least one of the selected floating outputs is already in the")
                    messageBuilder.AppendLine("project and all open and close hardware outputs associated")
                    messageBuilder.AppendLine("with the selected floating outputs will also be overriden.")
                    messageBuilder.AppendLine()
                    messageBuilder.AppendLine("Overwrite project's configurations with device configurations?")
                Else
                    messageBuilder.AppendLine("All open and close hardware outputs associated with the selected floating outputs will be overriden.")
                    messageBuilder.AppendLine()
                    messageBuilder.AppendLine("Overwrite open and close hardware outputs project's configuration with device configuration?")
                End If
            End If
            Dim response = MessageBox.Show(messageBuilder.ToString(), ApplicationInformation.ApplicationName, MessageBoxButtons.YesNo, MessageBoxIcon.Question)
            ' Only an explicit No cancels; Yes returns True and the overwrite goes ahead.
            Return (response <> Windows.Forms.DialogResult.No)
        End Function
    End Class
End Namespace
