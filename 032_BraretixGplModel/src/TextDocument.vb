' A project document holding a name and free text. Setting Name raises PropertyChanged with the
' old and new values. Setting Text notifies the owning project, if there is one. SetProject is
' reachable only through IDocument; it attaches the project and raises ProjectChanged.
' CopyDocumentToProject creates a document named "Copy of" plus this name, copies the text and
' adds it to the target project's Documents.
Imports Braretix.Shared.Serialization
Imports System.ComponentModel

<Serializable()> _
Public Class TextDocument
    Inherits SerializableObject
    Implements IDocument
    Implements INotifyPropertyChanged
    Implements ICopyProjectDocument

    <XmlElementName("Name")> Private m_Name As String
    <XmlElementName("Prj")> Private m_Project As Project

    <XmlElementName("Text")> Private m_Text As String

    <DCDescription("DrawingDocument_Name_DescriptionAttribute"), DCCategory("General_CategoryAttribute_Design"), _
    ParenthesizePropertyName(True)> _
    Public Property Name() As String Implements IDocument.Name
        Get
            Return Me.m_Name
        End Get
        Set(ByVal value As String)
            ' The check uses the untrimmed value: with "A" stored, setting "A " passes, stores "A"
            ' again and raises PropertyChanged with old and new both "A".
            If Me.m_Name = value Then Exit Property

            Dim oldValue As String = Me.m_Name
            Me.m_Name = value.Trim
            Me.OnPropertyChanged( _
                New PropertyChangedEventArgs(Me, "Name", oldValue, Me.m_Name))
        End Set
    End Property

    <Browsable(False)> _
    Public ReadOnly Property Project() As Project Implements IDocument.Project
        Get
            Return Me.m_Project
        End Get
    End Property

    <Browsable(False)> _
    Public Property Text() As String
        Get
            Return Me.m_Text
        End Get
        Set(value As String)
            ' Raises no PropertyChanged and does not compare the old text; every assignment
            ' notifies the project.
            Me.m_Text = value
            If Me.Project IsNot Nothing Then
                Me.Project.NotifyProjectChanged()
            End If
        End Set
    End Property

    Public Sub New()
        Me.New("New Text Document")
    End Sub

    Public Sub New(ByVal name As String)
        MyBase.New()
        Me.m_Name = name
    End Sub

    Protected Sub New(ByVal info As System.Runtime.Serialization.SerializationInfo, ByVal context As System.Runtime.Serialization.StreamingContext)
        MyBase.New(info, context)
    End Sub

    Private Sub IDocument_SetProject(prj As Project) Implements IDocument.SetProject
        Me.m_Project = prj
        Me.OnProjectChanged(EventArgs.Empty)
    End Sub

    Protected Overridable Sub OnPropertyChanged(ByVal e As PropertyChangedEventArgs)
        RaiseEvent PropertyChanged(Me, e)
    End Sub

    Protected Overridable Sub OnProjectChanged(ByVal e As EventArgs)

        RaiseEvent ProjectChanged(Me, e)

    End Sub

    ''' <summary>
    ''' The copy keeps only the name prefix and the text.
    ''' </summary>
    Public Function CopyDocumentToProject(targetProject As Project) As IDocument Implements ICopyProjectDocument.CopyDocumentToProject
        Dim copy As New TextDocument("Copy of " & Name)
        ' Runs before the copy is added, so copy.Project is still Nothing and this assignment
        ' notifies no project.
        copy.Text = Me.Text
        targetProject.Documents.Add(copy)
        Return copy
    End Function

    Public Event PropertyChanged As INotifyPropertyChanged.PropertyChangedEventHandler Implements INotifyPropertyChanged.PropertyChanged
    Public Event ProjectChanged As IDocument.ProjectChangedEventHandler Implements IDocument.ProjectChanged
End Class
