' Describes one block port bound to a configuration property of a LonMark profile, which is shown
' to users as a virtual network variable. The constructor stores the owning profile property and
' builds the display name from three parts: the owning network variable's name (if there is one),
' the property name and the tree node's full name. The owner of that property, either a LonMark
' object or a network variable, decides which LonMark object the port reports and the shape of the
' query path. ConfigurationProperty is a separate settable slot; nothing in this class reads it.
Imports Braretix.Gpl.Model.Compilation.ShortStack
Imports Braretix.Gpl.Model.Configuration
Imports Braretix.Gpl.Model.Platforms.ShortStack.LonMarkProfile
Imports Braretix.Network.Data.Lon
Namespace Shapes.Blocks.ShortStack

    Public Class CpPortInfo
        Inherits PortInfo

        ''' <summary>
        ''' Every CP port reports this one fixed index as its ProfileIndex, whatever property it
        ''' wraps.
        ''' </summary>
        Private Const FormwareNvIndexForCp As Integer = 1000
        Private ReadOnly m_ProfileConfigurationProperty As ShortStackLonMarkProfileConfigurationProperty
        Private m_ConfigurationProperty As Network.Data.Lon.IConfigurationProperty

        Public ReadOnly Property ProfileConfigurationProperty As ShortStackLonMarkProfileConfigurationProperty
            Get
                Return Me.m_ProfileConfigurationProperty
            End Get
        End Property

        Public Property ConfigurationProperty As IConfigurationProperty
            Get
                Return Me.m_ConfigurationProperty
            End Get
            Set(value As IConfigurationProperty)
                Me.m_ConfigurationProperty = value
            End Set
        End Property

        Public Overrides ReadOnly Property ProfileLonMarkObject As ShortStackLonMarkProfileObject
            Get
                ' A property owned directly by an object returns that object. Any other owner is
                ' cast to a network variable and returns that variable's object, so an owner of a
                ' third type fails the cast.
                If TypeOf Me.ProfileConfigurationProperty.Owner Is ShortStackLonMarkProfileObject Then
                    Return CType(ProfileConfigurationProperty.Owner, ShortStackLonMarkProfileObject)
                Else
                    Return CType(ProfileConfigurationProperty.Owner, ShortStackLonMarkProfileNetworkVariable).ProfileLonMarkObject
                End If
            End Get
        End Property

        Public Overrides ReadOnly Property ProfileIndex As Integer
            Get
                Return FormwareNvIndexForCp
            End Get
        End Property

        Public Overrides ReadOnly Property ProfileName As String
            Get
                Return "Virtual Network Variable"
            End Get
        End Property

        Public Overrides ReadOnly Property IOInstruction As ShortStackMultiParametersInstructions
            Get
                Return ShortStackMultiParametersInstructions.GenericLonMarkObjectInput
            End Get
        End Property

        ''' <summary>
        ''' The base constructor runs first, so Field and FieldIndex are set before the display name
        ''' is built here.
        ''' </summary>
        Public Sub New(owner As ShortStackLonMarkProfileConfigurationProperty, node As Braretix.Network.Data.Lon.Drf.TreeNodeBase, fieldIndex As Integer)
            MyBase.New(node, fieldIndex)

            ' The name is empty when the property hangs directly off an object, and that empty
            ' name also drops the dot separator below.
            Dim virtualNetworkVariableName As String = If(TypeOf owner.Owner Is ShortStackLonMarkProfileNetworkVariable, CType(owner.Owner, ShortStackLonMarkProfileNetworkVariable).Name, "")
            Me.m_ProfileConfigurationProperty = owner

            ' Example with no node name: network variable "nvoTemp" and property "cpMax" give
            ' "nvoTemp.cpMax"; with no network variable the result is just "cpMax".
            If String.IsNullOrEmpty(node.FullName) Then
                m_DisplayName = String.Format("{0}{2}{1}", virtualNetworkVariableName, ProfileConfigurationProperty.Name, If(String.IsNullOrEmpty(virtualNetworkVariableName), "", "."))
            Else
                ' Dots become "._" so that GetDisplayName also capitalises the part after each
                ' dot. For example, node "a.b_c" becomes "a._b_c", which splits to "a.", "b", "c"
                ' and gives "A.BC"; the display name is then "nvoTemp.cpMax.A.BC".
                m_DisplayName = String.Format("{0}{3}{1}.{2}", virtualNetworkVariableName, Me.ProfileConfigurationProperty.Name, MyBase.GetDisplayName(node.FullName.Replace(".", "._")), If(String.IsNullOrEmpty(virtualNetworkVariableName), "", "."))
            End If
        End Sub

        ''' <summary>
        ''' Builds a slash-separated path that selects the property under its owner. For example,
        ''' object "obj1" and property "cpX" give
        ''' LonMarkObjects:ProgrammaticName="obj1"/ConfigurationProperties:ProgrammaticName="cpX".
        ''' Names are inserted between the quotes unescaped.
        ''' </summary>
        Public Function GetConfigurationPropertyQueryPath() As String
            If TypeOf ProfileConfigurationProperty.Owner Is ShortStackLonMarkProfileObject Then
                Return $"LonMarkObjects:ProgrammaticName=""{CType(ProfileConfigurationProperty.Owner, ShortStackLonMarkProfileObject).Name}""/ConfigurationProperties:ProgrammaticName=""{Me.ProfileConfigurationProperty.Name}"""
            ElseIf TypeOf ProfileConfigurationProperty.Owner Is ShortStackLonMarkProfileNetworkVariable Then
                Dim nv As ShortStackLonMarkProfileNetworkVariable = CType(ProfileConfigurationProperty.Owner, ShortStackLonMarkProfileNetworkVariable)
                Return $"LonMarkObjects:ProgrammaticName=""{nv.ProfileLonMarkObject.Name}""/NetworkVariables:ProgrammaticName=""{nv.Name}""/ConfigurationProperties:ProgrammaticName=""{Me.ProfileConfigurationProperty.Name}"""
            End If
            ' Owners that are neither an object nor a network variable fall through to a path
            ' naming only the property.
            Return $"ConfigurationProperties:ProgrammaticName=""{Me.ProfileConfigurationProperty.Name}"""
        End Function

    End Class

End Namespace
