' Abstract task for deleting one resource. The resource name, index, type and platform are fixed
' at construction. The display name is derived from the resource name, and SilenceMode is a
' settable flag that this class never reads. Subclasses supply ExternalExecute, which receives the
' project to act on.
Option Strict On
Imports Braretix.Gpl.Model.Platforms

Namespace Configuration
	''' <summary>
	''' Base type that describes a task that performs the deletion of a resource.
	''' </summary>
	Public MustInherit Class DeleteResourceTask
		Inherits Task
#Region "properties"
		Private m_ResourceName As String
        Public ReadOnly Property ResourceName() As String
            Get
                Return m_ResourceName
            End Get
        End Property

        Private m_ResourceIndex As Integer
        Public ReadOnly Property ResourceIndex() As Integer
            Get
                Return m_ResourceIndex
            End Get
        End Property

        Private m_ResourceType As Type
        Public ReadOnly Property ResourceType() As Type
            Get
                Return m_ResourceType
            End Get
        End Property

        ''' <summary>
        ''' False unless set; any effect belongs to subclasses.
        ''' </summary>
        Private m_SilenceMode As Boolean = False
		Public Property SilenceMode As Boolean
			Get
				Return m_SilenceMode
			End Get
			Set(value As Boolean)
				m_SilenceMode = value
			End Set
		End Property

		Private m_Platform As Platform
		Public ReadOnly Property Platform As Platform
			Get
				Return m_Platform
			End Get
		End Property

#End Region

		''' <summary>
		''' Stores the arguments as given; none of them is checked here.
		''' </summary>
		Protected Sub New(resourceName As String, platform As Platform, resourceType As Type, resourceIndex As Integer)
            MyBase.New

			m_ResourceName = resourceName
			m_Platform = platform
            m_ResourceType = resourceType
            m_ResourceIndex = resourceIndex
        End Sub

        Public Overrides ReadOnly Property Name() As String
            Get
                ' A resource named "Input1" gives the name "Delete Input1".
                Return String.Format("Delete {0}", m_ResourceName)
            End Get
        End Property


        ''' <summary>
        ''' Each subclass defines the deletion itself, run against the project passed in.
        ''' </summary>
        Public MustOverride Sub ExternalExecute(project As Project)
    End Class
End Namespace
