Imports Braretix.Gpl.Model
Imports Braretix.Gpl.Model.Shapes
Imports Braretix.Gpl.Model.Configuration.Common.ViewModel
Imports Infragistics.Win

Namespace UIPlatforms
    ''' <summary>
    ''' Can mark an enum type or an enum field. AllowMultiple is not set, so it defaults to False
    ''' and a target takes at most one instance of this attribute. Inherited defaults to True.
    ''' </summary>
    <AttributeUsage(AttributeTargets.Enum Or AttributeTargets.Field)>
    Public Class GroupEnumItemAttribute
        Inherits GroupDisplayNameAttribute

        ''' <summary>
        ''' Stored as given. Any value can be attached, and it is not checked against the enum it is
        ''' applied to.
        ''' </summary>
        Private m_EnumItem As Object

        Public ReadOnly Property Enumitem As Object
            Get
                Return m_EnumItem
            End Get
        End Property

        ''' <summary>
        ''' The display name goes to the base attribute, so DisplayName returns it unless a subclass
        ''' overrides the property.
        ''' </summary>
        Public Sub New(ByVal displayname As String, ByVal item As Object)
            MyBase.New(displayname)
            m_EnumItem = item
        End Sub
    End Class

    ''' <summary>
    ''' Base attribute that gives an enum or enum field a group display name. Subclasses can replace
    ''' DisplayName because the property is Overridable.
    ''' </summary>
    <AttributeUsage(AttributeTargets.Enum Or AttributeTargets.Field)>
    Public Class GroupDisplayNameAttribute
        Inherits Attribute

        Private m_GroupDisplayName As String

        ''' <summary>
        ''' Returns the constructor argument unchanged, including Nothing or an empty string.
        ''' </summary>
        Public Overridable ReadOnly Property DisplayName As String
            Get
                Return m_GroupDisplayName
            End Get
        End Property

        Public Sub New(ByVal displayname As String)
            m_GroupDisplayName = displayname
        End Sub
    End Class

    ''' <summary>
    ''' Define an object type to describe a command action.
    ''' </summary>
    Public Class CommandActionInfo
        Inherits ShapeActionInfo

        Private _Command As ObjectCommand

        Public ReadOnly Property Command As ObjectCommand
            Get
                Return _Command
            End Get
        End Property

        ''' <summary>
        ''' Create a new instance.
        ''' </summary>
        ''' <param name="command">The command to execute.</param>
        ''' <param name="smallImage">
        ''' The small image to display with the action 
        ''' in the UI menu (same image than used in the UI tool bar).
        ''' </param>
        ''' <param name="callback">The callback to an object action (data flow action).</param>
        ''' <param name="description">A descriptive text for the action.</param>
        ''' <param name="defaultWeight">
        ''' The order of the action in the action container (Toolbar, Menu).
        ''' </param>
        ''' <param name="queryCallback">A callback used to query the status of the action.</param>
        Public Sub New(ByVal command As ObjectCommand,
                       ByVal smallImage As Image,
                       ByVal callback As ObjectActionCallback,
                       ByVal description As String,
                       ByVal defaultWeight As Integer,
                       ByVal queryCallback As ObjectActionQueryCallback)
            ' The display name has to be computed before the base constructor runs, so it comes
            ' from a Shared function rather than from instance state.
            MyBase.New(GetCommandDisplayName(command), smallImage, callback, description, defaultWeight, queryCallback)
            _Command = command
        End Sub

        ''' <summary>
        ''' Reads the text of the first DescriptionAttribute on the enum field named by
        ''' command.ToString(). Every ObjectCommand value passed in must be a declared field that
        ''' carries a DescriptionAttribute. An undeclared or combined value has no such field. A
        ''' field without the attribute makes the index (0) fail. Either case throws, and the action
        ''' is never constructed.
        ''' </summary>
        Private Shared Function GetCommandDisplayName(ByVal command As ObjectCommand) As String
            Return DirectCast(Attribute.GetCustomAttributes(DirectCast(command.GetType.GetField(command.ToString), System.Reflection.MemberInfo), GetType(System.ComponentModel.DescriptionAttribute))(0), System.ComponentModel.DescriptionAttribute).Description
        End Function
    End Class

    ''' <summary>
    ''' Define an ActionInfo that supports ObjectCommand binding for an ObjectResourceViewModel instance.
    ''' </summary>
    Public Class ObjectResourceActionInfo
        Inherits CommandActionInfo
        ''' <summary>
        ''' Set once in the constructor and read-only afterwards. Toolbar display for this action is
        ''' bound to this resource type.
        ''' </summary>
        Private _ObjectType As ObjectTypes
        ''' <summary>
        ''' Get the type of viewModel resource to bind the command.
        ''' </summary>
        Public ReadOnly Property ObjectType As ObjectTypes
            Get
                Return _ObjectType
            End Get
        End Property

        ''' <summary>
        ''' Create a new instance that supports a single command (ObjectCommand) for a ObjectResourceViewModel resource.
        ''' </summary>
        ''' <param name="command">The command type.</param>
        ''' <param name="objectType">
        ''' The type of resource that this action is bound. 
        ''' Define toolbar actions display.
        ''' </param>
        ''' <param name="smallImage">
        ''' The small image to display with the action 
        ''' in the UI menu (same image than used in the UI tool bar).
        ''' </param>
        ''' <param name="callback">The callback to an object action (data flow action).</param>
        ''' <param name="description">A descriptive text for the action.</param>
        ''' <param name="defaultWeight">
        ''' The order of the action in the action container (Toolbar, Menu).
        ''' </param>
        ''' <param name="queryCallback">A callback used to query the status of the action.</param>
        Public Sub New(ByVal command As ObjectCommand,
                       ByVal objectType As ObjectTypes,
                       ByVal smallImage As Image,
                       ByVal callback As ObjectActionCallback,
                       ByVal description As String,
                       ByVal defaultWeight As Integer,
                       ByVal queryCallback As ObjectActionQueryCallback)

            MyBase.New(command, smallImage, callback, description, defaultWeight, queryCallback)
            _ObjectType = objectType
        End Sub
    End Class

    ''' <summary>
    ''' Define an ActionInfo that supports ModuleObjectCommand binding for a given ModuleResourceViewModel of a DeviceViewModel.
    ''' </summary>
    Public Class ModuleResourceActionInfo
        Inherits CommandActionInfo
        ''' <summary>
        ''' Unlike ObjectType on ObjectResourceActionInfo, the module group stays writable after
        ''' construction.
        ''' </summary>
        Private _Module As ModuleObjectCommandGroup

        Public Property [Module] As ModuleObjectCommandGroup
            Get
                Return _Module
            End Get
            Set(ByVal value As ModuleObjectCommandGroup)
                _Module = value
            End Set
        End Property

        ''' <summary>
        ''' Create a new instance that support a ModuleCommand for a ModuleResource type.
        ''' </summary>
        ''' <param name="command">The command to execute.</param>
        ''' <param name="module">The module command group that this action is bound.</param>
        ''' <param name="smallImage">
        ''' The small image to display with the action 
        ''' in the UI menu (same image than used in the UI tool bar).
        ''' </param>
        ''' <param name="callback">The callback to an object action (data flow action).</param>
        ''' <param name="description">A descriptive text for the action.</param>
        ''' <param name="defaultWeight">
        ''' The order of the action in the action container (Toolbar, Menu).
        ''' </param>
        ''' <param name="queryCallback">A callback used to query the status of the action.</param>
        Public Sub New(ByVal command As ObjectCommand,
                       ByVal [module] As ModuleObjectCommandGroup,
                       ByVal smallImage As Image,
                       ByVal callback As ObjectActionCallback,
                       ByVal description As String,
                       ByVal defaultWeight As Integer,
                       ByVal queryCallback As ObjectActionQueryCallback)

            MyBase.New(command, smallImage, callback, description, defaultWeight, queryCallback)
            ' Assigned through the property setter, so any logic later added to the setter also
            ' runs at construction.
            Me.[Module] = [module]
        End Sub
    End Class
End Namespace
