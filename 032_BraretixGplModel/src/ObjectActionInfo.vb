Imports System.Drawing
''' <summary>
''' Definition of an Object action
''' </summary>
Public Class ObjectActionInfo

    ''' <summary> The internal text </summary>
    Private m_Text As String
    ''' <summary> The internal image </summary>
    Private m_SmallImage As Image
    ''' <summary> The internal action description </summary>
    Private m_Description As String
    ''' <summary> The internal action callback delegate </summary>
    Private m_Callback As ObjectActionCallback
    ''' <summary> The internal action query callback delegate </summary>
    Private m_QueryCallback As ObjectActionQueryCallback
    ''' <summary> The internal default weight for this action </summary>
    Private m_DefaultWeight As Integer = 1
    ''' <summary> Weither to begin a group with this action <c>true</c> begin a group <c>false</c> the action is within the current group menu</summary>
    Private m_BeginGroup As Boolean
    ''' <summary> The shortcut for this action</summary>
    Private m_Shortcut As System.Windows.Forms.Shortcut = System.Windows.Forms.Shortcut.None
    ''' <summary> The internal sub actions collection</summary>
    Private m_SubActions As List(Of ObjectActionInfo)

    ''' <summary>Gets or sets the shortcut for the menu action</summary>
    Public Property Shortcut() As System.Windows.Forms.Shortcut
        Get
            Return m_Shortcut
        End Get
        Set(ByVal value As System.Windows.Forms.Shortcut)
            m_Shortcut = value
        End Set
    End Property

    ''' <summary> Gets the action text </summary>
    Public Overridable ReadOnly Property Text() As String
        Get
            ' Used as the verb text by GetVerbsForObject. Derived classes may override it to
            ' supply computed text.
            Return m_Text
        End Get
    End Property

    ''' <summary> Gets the action small image</summary>
    Public ReadOnly Property SmallImage() As Image
        Get
            Return m_SmallImage
        End Get
    End Property

    ''' <summary> Gets the object action description </summary>
    ''' <value>The object action description</value>
    Public ReadOnly Property Description() As String
        Get
            Return m_Description
        End Get
    End Property

    ''' <summary> Gets or sets the action default weight. The higher the number, the earlier the action should be in the list of action when the are displayed </summary>
    Public Property DefaultWeight() As Integer
        Get
            ' Read by ObjectActionManager.OnSortActionsByDefault. It starts at 1, which the
            ' three-argument constructor keeps.
            Return m_DefaultWeight
        End Get
        Set(ByVal value As Integer)
            m_DefaultWeight = value
        End Set
    End Property

    ''' <summary>Each item of the property grid can provide different functionnalities. For instance,
    ''' a browse button for file or color selection. A click on the browse button will open a dropdown and the list of
    ''' the different choices will be displayed in a dropdown window below the button itself. Gets the sub action.</summary>
    ''' <value>The object action sub actions</value>
    Public ReadOnly Property SubActions() As List(Of ObjectActionInfo)
        Get
            ' Reading SubActions creates the list, so it never returns Nothing. HasSubActions does
            ' not create it and is False for an empty list.
            If (m_SubActions Is Nothing) Then
                m_SubActions = New List(Of ObjectActionInfo)
            End If
            Return m_SubActions
        End Get
    End Property

    ''' <summary> Gets an indication if the object action has sub actions</summary>
    Public ReadOnly Property HasSubActions() As Boolean
        Get
            ' GetVerbsForObject skips any action for which this is True, so adding even one
            ' sub-action removes the action from the verb list.
            Return (m_SubActions IsNot Nothing AndAlso m_SubActions.Count > 0)
        End Get
    End Property

    ''' <summary> Gets or sets weither to begin a group with this action or not </summary>
    Public Property BeginGroup() As Boolean
        Get
            Return m_BeginGroup
        End Get
        Set(ByVal value As Boolean)
            m_BeginGroup = value
        End Set
    End Property

    ''' <summary> Create a new instance of an ObjectActionInfo class</summary>
    ''' <param name="text">The action text</param>
    ''' <param name="smallImage">The small image to display for the action</param>
    ''' <param name="callback">The callback function</param>
    Public Sub New(ByVal text As String, ByVal smallImage As Image, ByVal callback As ObjectActionCallback)
        ' Set the internal variable
        m_Text = text
        ' This constructor sets no description and no query callback, so the action is valid for
        ' every object and its weight stays 1.
        m_SmallImage = smallImage
        ' Set the internal callback function
        m_Callback = callback
    End Sub

    ''' <summary> Create a new instance of an ObjectActionInfo class</summary>
    ''' <param name="text">The action text</param>
    ''' <param name="smallImage">The small image to  display for the action</param>
    ''' <param name="callback">The callback function</param>
    ''' <param name="description">The action description. or string.empty to no set a description variable</param>
    Public Sub New(ByVal text As String, ByVal smallImage As Image, ByVal callback As ObjectActionCallback, ByVal description As String, ByVal defaultWeight As Integer)
        ' Set the internal variable
        m_Text = text
        ' The description is stored as given; Nothing is kept as Nothing.
        m_SmallImage = smallImage
        m_Description = description
        ' Set the internal callback function
        m_Callback = callback
        ' Set the internal action default weight
        m_DefaultWeight = defaultWeight
    End Sub

    ''' <summary> Create a new instance of an ObjectActionInfo class</summary>
    ''' <param name="text">The action text</param>
    ''' <param name="smallImage">The small image to  display for the action</param>
    ''' <param name="callback">The callback function</param>
    ''' <param name="description">The action description. or string.empty to no set a description variable</param>
    Public Sub New(ByVal text As String,
                ByVal smallImage As Image,
                       ByVal callback As ObjectActionCallback,
                       ByVal description As String,
                       ByVal defaultWeight As Integer,
                       ByVal queryCallback As ObjectActionQueryCallback)
        ' Set the internal variable
        m_Text = text
        ' When queryCallback is Nothing, IsActionValid returns True for every object.
        m_SmallImage = smallImage
        m_Description = description
        ' Set the internal callback function
        m_Callback = callback
        ' Set the internal query callback function
        m_QueryCallback = queryCallback
        ' Set the internal action default weight
        m_DefaultWeight = defaultWeight
    End Sub

    ''' <summary>Call the registered callback method associate with the object action</summary>
    ''' <param name="obj">The Object on which the action will be execute</param>
    Public Overridable Sub InvokeAction(ByVal obj As Object)
        ' Do we have a valid callback set for this operation ?
        If (m_Callback IsNot Nothing) Then
            ' Invoke the callback
            m_Callback.Invoke(Me, obj)
        End If
    End Sub

    ''' <summary>Determines weither the current object action is valid for the specified object instance</summary>
    ''' <param name="obj">The object instance to validate</param>
    ''' <returns><c>True</c>If the object action is valid for the related object instance, otherwise <c>false</c></returns>
    Public Overridable Function IsActionValid(ByVal obj As Object) As Boolean
        ' Do we have a valid query callback?
        If (m_QueryCallback Is Nothing) Then
            Return True
        Else
            ' Called for each candidate object every time actions are gathered, so the callback
            ' should be cheap and free of side effects.
            Return m_QueryCallback.Invoke(Me, obj)
        End If
    End Function

End Class
