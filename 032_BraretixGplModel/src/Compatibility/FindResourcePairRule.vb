Imports Braretix.Shared.Xml
Imports Braretix.Gpl.Model.Platforms
Imports System.Xml

Namespace Compatibility

    ''' <summary>
    ''' Represents a rule that finds the resource of a specific type that is a clone of another resource
    ''' of a different type but actually represents the same interface in a new platform.
    ''' </summary>
    Public Class FindResourcePairRule
        Inherits ProjectConversionRule

        Private m_LeftType As Type
        Private m_RightType As Type
        Private m_ConvertFavorites As Boolean
        Private m_FavoriteConverterType As Type


#Region "Properties"

        ''' <summary>
        ''' Gets or sets the type of the original resource.
        ''' </summary>
        Public Property LeftType() As Type
            Get
                Return Me.m_LeftType
            End Get
            Set(ByVal value As Type)
                Me.m_LeftType = value
            End Set
        End Property

        ''' <summary>
        ''' Gets or sets the type of the target resource.
        ''' </summary>
        Public Property RightType() As Type
            Get
                Return Me.m_RightType
            End Get
            Set(ByVal value As Type)
                Me.m_RightType = value
            End Set
        End Property

        ''' <summary>
        ''' Gets or sets a boolean value indicating whether favorites need to be copied.
        ''' </summary>
        Public Property ConvertFavorites() As Boolean
            Get
                Return Me.m_ConvertFavorites
            End Get
            Set(ByVal value As Boolean)
                Me.m_ConvertFavorites = value
            End Set
        End Property

        ''' <summary>
        ''' Gets or sets the type of the class used to convert the favorites from the left to the right type.
        ''' </summary>
        ''' <remarks>In most cases, this property can be kept at its default value (Nothing). Change this value
        ''' only if a specific converter needs to be used.</remarks>
        Public Property FavoriteConverterType() As Type
            Get
                Return Me.m_FavoriteConverterType
            End Get
            Set(ByVal value As Type)
                Me.m_FavoriteConverterType = value
            End Set
        End Property
#End Region

#Region "Methods"
        Public Sub New()
            MyBase.New()
        End Sub

		Public Sub New(ByVal xmlNode As XmlNode)
			MyBase.New(xmlNode)
            Dim leftString As String = XmlTools.GetAttributeValue("left", xmlNode)
            Dim rightString As String = XmlTools.GetAttributeValue("right", xmlNode)
            ' If the attribute is missing, favorites are converted. Only "true" in any case
            ' enables it when the attribute is present.
            Me.m_ConvertFavorites = String.Equals(Braretix.Shared.Xml.XmlTools.GetAttributeValue("convertFavorites", xmlNode, "true"), "true", StringComparison.InvariantCultureIgnoreCase)
            Dim favoriteConverterString As String = XmlTools.GetAttributeValue("favoriteConverter", xmlNode, String.Empty)

            ' A leading dot is shorthand for the configuration namespace: ".X" becomes
            ' "Braretix.Gpl.Model.Configuration.X".
            If leftString.StartsWith(".") Then
                leftString = "Braretix.Gpl.Model.Configuration" + leftString
            End If

            If rightString.StartsWith(".") Then
                rightString = "Braretix.Gpl.Model.Configuration" + rightString
            End If

            ' A leading dot in the converter name expands to the compatibility namespace in the
            ' same way.
            If favoriteConverterString.StartsWith(".") Then
                favoriteConverterString = "Braretix.Gpl.Model.Compatibility" + favoriteConverterString
            End If

            ' Type.GetType returns Nothing when the name cannot be resolved. In that case
            ' InternalRun finds no pairs.
            Me.m_LeftType = Type.GetType(leftString)
            Me.m_RightType = Type.GetType(rightString)

            If String.IsNullOrEmpty(favoriteConverterString) Then
                Me.FavoriteConverterType = Nothing
            Else
                Me.FavoriteConverterType = Type.GetType(favoriteConverterString)
            End If

        End Sub

        Public Overrides Function Run(ByVal project As Project, ByVal platform As Platform, ByVal parentOutput As ConversionRuleOutput) As ConversionRuleOutput
            ' The cast relies on InternalRun returning a FindResourcePairRuleOutput. The base Run
            ' has already run the child rules, so they work on new resources that are still
            ' between BeginUpdate and EndUpdate.
            Dim output As FindResourcePairRuleOutput = DirectCast(MyBase.Run(project, platform, parentOutput), FindResourcePairRuleOutput)

            'Save/update the resources
            For Each p As KeyValuePair(Of Configuration.ResourceUsageInfo, Configuration.ResourceUsageInfo) In output.Pairs
                If TypeOf p.Value Is Configuration.ConfigurableResource Then
                    DirectCast(p.Value, Configuration.ConfigurableResource).Save()
                End If

                ' This closes the BeginUpdate opened in InternalRun, after all child rules have
                ' finished.
                p.Value.EndUpdate()
            Next

            Return output
        End Function

		Protected Overrides Function InternalRun(ByVal project As Project, ByVal platform As Platform, ByVal parentOutput As ConversionRuleOutput) As ConversionRuleOutput
			' The output is created even when a type is unresolved, in which case it holds an
			' empty pair list.
			Dim output As FindResourcePairRuleOutput = New FindResourcePairRuleOutput(Me, parentOutput)

			If Me.m_LeftType IsNot Nothing AndAlso Me.m_RightType IsNot Nothing Then

				Dim oldResources As List(Of Configuration.ResourceUsageInfo) = project.ResourceManager.GetResources(Me.m_LeftType, True, True)

				For Each oldResource As Configuration.ResourceUsageInfo In oldResources

                    If Me.EvaluateConditionOnObject(oldResource) Then
                        'Get the corresponding resource
                        Dim newResource As Configuration.ResourceUsageInfo = Nothing

                        ' An exception from CreateInactiveResource is swallowed, and that old
                        ' resource simply gets no pair. The new resource takes the old resource's
                        ' index.
                        Try
                            'Remark: we could also use the new project's resource manager to find resources (for a copy between projects)
                            newResource = project.ResourceManager.CreateInactiveResource(Me.m_RightType, oldResource.Index)
                        Catch ex As Exception
                        End Try

                        'If a new resource is found:
                        If newResource IsNot Nothing Then
                            'Keep track of what was changed
                            output.Pairs.Add(New KeyValuePair(Of Configuration.ResourceUsageInfo, Configuration.ResourceUsageInfo)(oldResource, newResource))

                            ' The update stays open until Run saves the resource, once the child
                            ' rules are done.
                            newResource.BeginUpdate()

                            ' Both resources are set up, if not done already, before the favorites
                            ' are converted.
                            If oldResource.DevicePlatform Is Nothing Then
                                oldResource.SetupResource()
                            End If

                            If newResource.DevicePlatform Is Nothing Then
                                newResource.SetupResource()
                            End If

                            If Me.ConvertFavorites Then
                                ' The default FavoriteConverter is used unless a type is given. A
                                ' custom type needs a parameterless constructor and must derive
                                ' from FavoriteConverter.
                                Dim favoriteConverter As FavoriteConverter = If(Me.FavoriteConverterType Is Nothing, New FavoriteConverter(), DirectCast(Activator.CreateInstance(Me.FavoriteConverterType), FavoriteConverter))
                                Try
                                    ' Both resources must be AdvancedConfigurableResource. A
                                    ' failed cast lands in the Catch and is ignored like any other
                                    ' conversion error.
                                    favoriteConverter.ConvertFavorites(DirectCast(oldResource, Configuration.AdvancedConfigurableResource), DirectCast(newResource, Configuration.AdvancedConfigurableResource))
                                Catch ex As Exception
                                    'The favorites conversion failed. Ignore
                                End Try
                            End If

                        End If

                    End If

                Next
            End If

			Return output
		End Function
#End Region

	End Class

End Namespace
