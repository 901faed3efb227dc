' Supplies the drop-down grid editor that lists limited resources on the IP platform. The
' constructor builds the grid columns: a Module column first, then Name, then extra columns chosen
' by which BACnet IP resource class the edited type derives from. The editor also offers a link
' labelled for managing IO modules. Clicking it closes the drop-down, opens the platform's IO
' module configuration and clears the selection. GetIndexList gathers the Index of every resource
' of the edited type.
Imports Braretix.Gpl.UI
Imports Braretix.Gpl.Model
Imports Braretix.Gpl.Model.Configuration
Imports Braretix.Gpl.Model.Configuration.IP

''' <summary>
''' This class defines a specific grid view limited resource editor for the ip platform
''' </summary>
Public Class GridViewIOModuleResourceEditor
    Inherits GridViewLimitedResourceEditor

#Region "Properties"

#Region "Overriden Properties"

    ''' <inheritdoc/>
    Protected Overrides ReadOnly Property ProvideAddResourceLabel() As Boolean
        Get
            ' Returning True turns on the link whose text and click handling are overridden in
            ' this class.
            Return True
        End Get
    End Property

    ''' <inheritdoc/>
    Protected Overrides ReadOnly Property AddResourceLabelText() As String
        Get
            Return "Manage IO Modules..."
        End Get
    End Property

#End Region

#End Region

#Region "Constructors"


    ''' <summary>
    ''' Constructs a new <see cref="GridViewIOModuleResourceEditor"/> object given an <see cref="GplApplication"/> and a <see cref="System.Type"/>.
    ''' </summary>
    ''' <param name="application">A <see cref="GplApplication"/> object.</param>
    ''' <param name="resourceType">A <see cref="System.Type"/>.</param>
    Public Sub New(ByVal application As GplApplication, ByVal resourceType As Type)
        MyBase.New(application, resourceType)
        ' The Module column goes in at index 0, so it comes before any columns already in the list
        ' after the base constructor ran. Name is appended at the end.
        Me.ResourceGridColumns.Insert(0, New LimitedResourceEditorTextGridColumn(Me, "Module", "Module", "GetModuleNameToDisplay()"))
        Me.ResourceGridColumns.Add(New LimitedResourceEditorTextGridColumn(Me, "Name", "Name", "Name"))

        ' Select Case True runs only the first Case whose test holds. A type assignable to several
        ' of these classes gets only the first matching set of columns. A type that matches none
        ' keeps just the base columns plus Module and Name.
        Select Case True
            Case GetType(BacnetIPHardwareInputResource).IsAssignableFrom(resourceType)
                Me.ResourceGridColumns.Add(New LimitedResourceEditorTextGridColumn(Me, "SignalInterpretation", "SignalInterpretation", "SignalInterpretation/Value"))
                Me.ResourceGridColumns.Add(New LimitedResourceEditorTextGridColumn(Me, "SignalType", "SignalType", "SignalType/Value"))
                Me.ResourceGridColumns.Add(New LimitedResourceEditorTextGridColumn(Me, "Format", "Format", "ResourceFormat"))
            Case GetType(BacnetIPHardwareOutputResource).IsAssignableFrom(resourceType)
                Me.ResourceGridColumns.Add(New LimitedResourceEditorTextGridColumn(Me, "SignalType", "SignalType", "SignalType/Value"))
                Me.ResourceGridColumns.Add(New LimitedResourceEditorTextGridColumn(Me, "Format", "Format", "ResourceFormat"))
            Case GetType(BacnetIPFloatingOutputResource).IsAssignableFrom(resourceType)
                Me.ResourceGridColumns.Add(New LimitedResourceEditorTextGridColumn(Me, "CloseOutput", "CloseOutput", "GetCloseOutputNameToDisplay()"))
                Me.ResourceGridColumns.Add(New LimitedResourceEditorTextGridColumn(Me, "OpenOutput", "OpenOutput", "GetOpenOutputNameToDisplay()"))
        End Select
    End Sub

#End Region

#Region "Methods"

    ''' <inheritdoc/>
    Protected Overrides Sub OnAddResourceLabelClicked(sender As Object, e As System.Windows.Forms.LinkLabelLinkClickedEventArgs)
        Me.CloseDropDown()
        ' CType throws InvalidCastException if the application's UI platform is not an
        ' IPUIPlatform.
        CType(Me.Application.UIPlatform, IPUIPlatform).ShowResourceConfiguration(GetType(BacnetIPIOModuleResource))
        Me.ClearSelection()
    End Sub

    ''' <inheritdoc/>
    Protected Overrides Function GetIndexList() As List(Of Integer)
        Dim result As New List(Of Integer)
        ' Indexes are added in the order the resource manager returns the resources. If there are
        ' no resources, the result is an empty list.
        Me.Application.ProjectManager.Project.ResourceManager.GetResources(Me.ResourceType, True).ForEach(Sub(resource) result.Add(resource.Index))
        Return result
    End Function


#End Region

End Class
