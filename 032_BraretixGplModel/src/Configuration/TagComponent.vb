Imports System.ComponentModel
Imports System.Runtime.Serialization
Imports System.Xml.Serialization

Imports Braretix.Shared.Properties
Imports Braretix.Shared.Tools

Imports Braretix.Gpl.Model.Configuration

Namespace Configuration
	''' <summary>
	''' A tag <see cref="Component">component</see>
	''' </summary>
	<Serializable()> _
    <XmlElementName("Tag")> _
	Public MustInherit Class TagComponent
        Inherits [Shared].Properties.Component

#Region "Accessors"

        ''' <summary>
        ''' Gets the kind of the tag.
        ''' </summary>
        ''' <value>
        ''' The kind.
        ''' </value>
        ''' <remarks>
        ''' </remarks>
        <DefaultValue(TagKind.String)> _
        <DisplayName("Type")> _
        Public Overridable ReadOnly Property Kind() As GenericProperty(Of TagKind)
            Get
                ' The key must match the name given in InitializeProperties; the same holds for
                ' "Data".
                Return DirectCast(Me.Properties.Item("Kind"), GenericProperty(Of TagKind))
            End Get
        End Property
        ''' <summary>
        ''' Gets or sets the value of the tag.
        ''' </summary>
        ''' <value>
        ''' The value.
        ''' </value>
        ''' <remarks>
        ''' </remarks>
        <DefaultValue("")> _
        <DisplayName("Value")> _
        Public Overridable ReadOnly Property Data() As GenericProperty(Of Object)
            Get
                ' Data is typed as Object because its content depends on Kind: a Boolean, a number
                ' or a string.
                Return DirectCast(Me.Properties.Item("Data"), GenericProperty(Of Object))
            End Get
        End Property
#End Region ' Accessors

#Region "Serialization"

        ''' <summary>
        ''' Common constructor for xml or soap deserialization.
        ''' </summary>
        Public Sub New()
            MyBase.New()
        End Sub
        Public Sub New(ByVal info As SerializationInfo, ByVal context As StreamingContext)
            MyBase.New(info, context)
        End Sub

#End Region


#Region "Methods"

        ''' <summary>
        ''' Initializes the available properties for this instance.
        ''' </summary>
        Protected Overrides Sub InitializeProperties()
            ' The base properties are set up before Kind and Data are added.
            MyBase.InitializeProperties()

            MyBase.AddProperty(New GenericProperty(Of TagKind)(Me, "Kind"))
            MyBase.AddProperty(New GenericProperty(Of Object)(Me, "Data"))

            ' Save runs only after both tag properties exist.
            Me.Save()
        End Sub

#End Region ' Methods

    End Class


    ''' <summary>
    ''' The <see cref="ResourceDrivenUserTriggerAttribute">attribute</see> flags specific user trigger methods on properties.
    ''' </summary>
    ''' <remarks></remarks>
    <AttributeUsage(AttributeTargets.Property Or AttributeTargets.Field, AllowMultiple:=False)> _
    Public NotInheritable Class ResourceDrivenUserTriggerAttribute
        Inherits Attribute
        Implements IBooleanAttribute

        ''' <summary>
        ''' Whether or not the property is to be provide the trigger
        ''' </summary>
        Private m_IsTrigger As Boolean

        ''' <summary>
        ''' Whether or not the property is to be provide the trigger
        ''' </summary>
        Public ReadOnly Property IsTrigger As Boolean
            Get
                Return m_IsTrigger
            End Get
        End Property


       
        ''' <summary>
        ''' Indicates whether the property new value must actually change
        ''' </summary>
        Private m_EnsureValueHasChanged As Boolean

        ''' <summary>
        ''' Indicates whether the property new value must actually change
        ''' </summary>
        Public ReadOnly Property EnsureValueHasChanged As Boolean
            Get
                Return m_EnsureValueHasChanged
            End Get
        End Property

       
        ''' <summary>
        ''' Creates a new instance of the underlying class
        ''' </summary>
        ''' <param name="isTrigger">Whether or not the property is to be provide the trigger</param>
        Public Sub New(isTrigger As Boolean)
            ' With this constructor EnsureValueHasChanged stays False.
            m_IsTrigger = isTrigger
        End Sub

        ''' <summary>
        ''' Creates a new instance of the underlying class
        ''' </summary>
        ''' <param name="isTrigger">Whether or not the property is to be provide the trigger</param>
        ''' <param name="ensureValueHasChanged">Indicates whether the property new value must actually change</param>
        Public Sub New(isTrigger As Boolean, ensureValueHasChanged As Boolean)
            m_IsTrigger = isTrigger

            m_EnsureValueHasChanged = ensureValueHasChanged
        End Sub

        ''' <summary>
        ''' The interface member is private, so the trigger flag is read as IsTrue only through
        ''' IBooleanAttribute and maps straight to IsTrigger.
        ''' </summary>
        Private ReadOnly Property IsTrue As Boolean Implements IBooleanAttribute.IsTrue
            Get
                Return Me.IsTrigger
            End Get
        End Property
    End Class
End Namespace
