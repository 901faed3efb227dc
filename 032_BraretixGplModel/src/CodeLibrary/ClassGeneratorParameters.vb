Imports System.Drawing
Imports Braretix.Gpl.Model.Shapes.Blocks


Namespace CodeLibrary
    ''' <summary>Describes the parameters used to generate classes.</summary>
    Public Class ClassGeneratorParameters
        ''' <summary>
        ''' Document and class name are fixed at construction. All other settings can be changed
        ''' afterwards.
        ''' </summary>
        Private m_Document As IDrawingDocument
        Private m_ClassName As String
        Private m_ClassNamespace As String
        Private m_ProgrammaticName As String
        Private m_AutoHandleVariableNames As Boolean
        ''' <summary>
        ''' Default image expression. ImageString also returns it when set to null or empty.
        ''' </summary>
        Private m_Image As String = "MyBase.Image"
        Private m_Color As Color
        Private m_Category As BlockCategory = BlockCategory.User
        ''' <summary>
        ''' Used as given, since the setter does no range check.
        ''' </summary>
        Private m_DefaultWidth As Integer = 100
        Private m_ExposeContent As Boolean
        Private m_ExtraInformation As String

        ''' <summary>
        ''' On unless switched off.
        ''' </summary>
        Private m_EnableResourceManagement As Boolean = True


        ''' <summary>Gets the drawing document.</summary>
        ''' <returns>The drawing document.</returns>
        Public ReadOnly Property Document As IDrawingDocument
            Get
                Return m_Document
            End Get
        End Property

        ''' <summary>Gets the name of the class generated.</summary>
        ''' <returns>A <see cref="string" />.</returns>
        Public ReadOnly Property ClassName As String
            Get
                Return m_ClassName
            End Get
        End Property

        ''' <summary>Gets or sets the namespace of the class generated.</summary>
        ''' <returns>A <see cref="String" />.</returns>
        Public Property ClassNamespace As String
            Get
                Return m_ClassNamespace
            End Get
            Set(ByVal value As String)
                m_ClassNamespace = value
            End Set
        End Property

        ''' <summary>Gets or sets programmatic name of the class generated.</summary>
        ''' <returns>A <see cref="string" />.</returns>
        Public Property ProgrammaticName As String
            Get
                ' Falls back to ClassName when unset or empty.
                Return If(String.IsNullOrEmpty(m_ProgrammaticName), ClassName, m_ProgrammaticName)
            End Get
            Set(ByVal value As String)
                m_ProgrammaticName = value
            End Set
        End Property

        ''' <summary>Gets or sets value indicating whether variable names are automatically handled.</summary>
        ''' <returns>The value.</returns>
        Public Property AutoHandleVariableNames As Boolean
            Get
                Return m_AutoHandleVariableNames
            End Get
            Set(ByVal value As Boolean)
                m_AutoHandleVariableNames = value
            End Set
        End Property

        ''' <summary>Gets or sets the string for image associated with the class generated.</summary>
        ''' <returns>The <see cref="string" />.</returns>
        Public Property ImageString As String
            Get
                Return If(String.IsNullOrEmpty(m_Image), "MyBase.Image", m_Image)
            End Get
            Set(ByVal value As String)
                m_Image = value
            End Set
        End Property

        ''' <summary>Gets or sets the color associated with the class generated.</summary>
        ''' <returns>The <see cref="Color" />.</returns>
        Public Property Color As Color
            Get
                ' Resolved on each read, so an unset color follows later Category changes. For
                ' example, leaving Color empty and then setting Category returns that category's
                ' block color.
                Return If(m_Color.IsEmpty, BlockAppearanceManager.GetBlockColor(m_Category), m_Color)
            End Get
            Set(ByVal value As Color)
                m_Color = value
            End Set
        End Property

        ''' <summary>Gets or sets the category associated with the class generated.</summary>
        ''' <returns>The <see cref="BlockCategory" />.</returns>
        Public Property Category As BlockCategory
            Get
                Return m_Category
            End Get
            Set(ByVal value As BlockCategory)
                m_Category = value
            End Set
        End Property

        ''' <summary>Gets or sets the default width associated with the class generated.</summary>
        ''' <returns>The <see cref="int" />.</returns>
        Public Property DefaultWidth As Integer
            Get
                Return m_DefaultWidth
            End Get
            Set(ByVal value As Integer)
                m_DefaultWidth = value
            End Set
        End Property

        ''' <summary>Gets or sets the boolean value indicating if the children must be exposed or not</summary>
        Public Property ExposeContent As Boolean
            Get
                Return m_ExposeContent
            End Get
            Set(ByVal value As Boolean)
                m_ExposeContent = value
            End Set
        End Property

        ''' <summary>Gets or sets the some extra information associated with the class</summary>
        Public Property ExtraInformation As String
            Get
                Return m_ExtraInformation
            End Get
            Set(ByVal value As String)
                m_ExtraInformation = value
            End Set
        End Property

        Public Property EnableResourceManagement As Boolean
            Get
                Return m_EnableResourceManagement
            End Get
            Set(value As Boolean)
                m_EnableResourceManagement = value
            End Set
        End Property

        ''' <summary>Creates a new <see cref="ClassGeneratorParameters"/> instance.</summary>
        ''' <param name="document">The document.</param>
        ''' <param name="className">The name of the class.</param>
        Public Sub New(ByVal document As IDrawingDocument, ByVal className As String)
            m_Document = document
            m_ClassName = className
        End Sub
    End Class
End Namespace
