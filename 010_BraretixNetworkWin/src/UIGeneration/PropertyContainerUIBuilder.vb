Imports Braretix.Shared.Properties
Imports System.Windows.Forms
Imports System.ComponentModel

Namespace UIGeneration
    ''' <summary>
    ''' Template for building one group's container: create it, let handlers filter or replace it,
    ''' fill it, then let handlers replace it again.
    ''' </summary>
    Public MustInherit Class PropertyContainerUIBuilder
        Public Event PropertyGroupGenerating(sender As Object, e As PropertyGroupGeneratingEventArgs)
        Public Event PropertyGroupGenerated(sender As Object, e As PropertyGroupGeneratedEventArgs)

        Protected Sub New()
        End Sub

        ''' <summary>
        ''' Create only the property editor user control which is then bound to the property it will edit (value, name, type and description).
        ''' </summary>
        ''' <param name="uiBuilder">Ui builder.</param>
        ''' <param name="parentControl">Parent control.</param>
        ''' <param name="prop">Property.</param>
        Public MustOverride Function RecreatePropertyEditor(ByVal uiBuilder As DynamicUIBuilder, ByVal parentControl As Control, ByVal prop As ObjectProperty) As PropertyEditor

        ''' <summary>
        ''' Build the property container of a property group, given the group metadata.
        ''' This method template is invoked when building any property groups.
        ''' </summary>
        ''' <param name="uiBuilder">Ui builder.</param>
        ''' <param name="propGroup">Property group.</param>
        ''' <param name="indentationLevel">Indentation level.</param>
        Public Overridable Function BuildPropertyContainer(ByVal uiBuilder As DynamicUIBuilder, ByVal propGroup As PropertyGroup, ByVal indentationLevel As Integer) As Control

            ' Create the control where the property editors will be put in.
            Dim propertyEditorsContainer As Control = CreateContainerControl(uiBuilder, propGroup)

            Dim props As List(Of ObjectProperty) = GetPropertiesToBuild(uiBuilder, propGroup)

            Dim args = New PropertyGroupGeneratingEventArgs(propGroup, propertyEditorsContainer, props.ToArray)
            OnPropertyGroupGenerating(args)

            ' Nothing tells the caller to leave this group out.
            If args.Cancel Then
                ' Skip any further generation for this group
                propertyEditorsContainer.Dispose()
                Return Nothing
            End If

            ' When a Generating handler supplies its own control, filling is skipped and the
            ' Generated event receives that control.
            If args.ContainerControl IsNot propertyEditorsContainer Then
                ' Another control was created for this group. Use that as container instead.
                ' This is useful when consumers want to completely redesign this group's property editors while reusing the group layout
                Dim groupArgs = New PropertyGroupGeneratedEventArgs(propGroup, args.ContainerControl, props.ToArray)
                OnPropertyGroupGenerated(groupArgs)
                If groupArgs.ContainerControl IsNot propertyEditorsContainer Then
                    propertyEditorsContainer.Dispose()
                End If
                Return groupArgs.ContainerControl
            End If

            ' If args.ListOfProperties.Count = 0 then this group won't have any editor, let's skip it.
            props.Clear()
            props.AddRange(args.ListOfProperties)

            Me.FillGroupControl(uiBuilder, propertyEditorsContainer, props, indentationLevel)

            ' A group that produced no controls is disposed and reported as Nothing.
            If propertyEditorsContainer.Controls.Count = 0 Then
                propertyEditorsContainer.Dispose()
                Return Nothing
            End If

            ' Here args.ContainerControl is still the container that was just filled.
            Dim containerArgs As PropertyGroupGeneratedEventArgs = New PropertyGroupGeneratedEventArgs(propGroup, args.ContainerControl, props.ToArray)
            Me.OnPropertyGroupGenerated(containerArgs)

            ' When a Generated handler substitutes a control, the filled container is disposed and
            ' the substitute is returned.
            If containerArgs.ContainerControl IsNot propertyEditorsContainer Then
                propertyEditorsContainer.Dispose()
                Return containerArgs.ContainerControl
            Else
                Return propertyEditorsContainer
            End If
        End Function

        ''' <summary>
        ''' Collects the group's properties, leaving out those in ContainersToExclude and those
        ''' marked Browsable(False).
        ''' </summary>
        Protected Overridable Function GetPropertiesToBuild(ByVal uiBuilder As DynamicUIBuilder, ByVal propGroup As PropertyGroup) As List(Of ObjectProperty)
            Dim props As New List(Of ObjectProperty)()
            For Each prop As ObjectProperty In propGroup.Properties
                If (uiBuilder.ContainersToExclude.Contains(prop)) Then
                    Continue For
                End If

                ' Do not show properties with Browsable=false
                Dim browsableAttribute As BrowsableAttribute = CType(prop.GetAttribute(GetType(BrowsableAttribute), True), BrowsableAttribute)
                If (browsableAttribute IsNot Nothing AndAlso browsableAttribute.Browsable = False) Then
                    Continue For
                End If

                props.Add(prop)
            Next

            Return props
        End Function

        Protected Overridable Sub OnPropertyGroupGenerating(ByVal e As PropertyGroupGeneratingEventArgs)
            RaiseEvent PropertyGroupGenerating(Me, e)
        End Sub

        Protected Overridable Sub OnPropertyGroupGenerated(ByVal e As PropertyGroupGeneratedEventArgs)
            RaiseEvent PropertyGroupGenerated(Me, e)
        End Sub

        Protected MustOverride Function CreateContainerControl(ByVal uiBuilder As DynamicUIBuilder, ByVal propGroup As PropertyGroup) As Control

        ''' <summary>
        ''' Fills the property group's container control with property editor
        ''' </summary>
        ''' <param name="uiBuilder">Ui builder.</param>
        ''' <param name="containerControl">Container control.</param>
        ''' <param name="properties">Properties.</param>
        ''' <param name="indentationLevel">Indentation level.</param>
        Protected MustOverride Sub FillGroupControl(ByVal uiBuilder As DynamicUIBuilder, ByVal containerControl As Control, ByVal properties As List(Of ObjectProperty), ByVal indentationLevel As Integer)
    End Class

    Public Class PropertyGroupGeneratedEventArgs : Inherits EventArgs

        Public ReadOnly Property Group() As PropertyGroup
        ''' <summary>
        ''' This list is a copy of the array passed in, so handlers can change it without affecting
        ''' the caller's array.
        ''' </summary>
        Public ReadOnly Property ListOfProperties As New List(Of ObjectProperty)

        Private m_ContainerControl As Control
        Public Property ContainerControl As Control
            Get
                Return m_ContainerControl
            End Get
            Set(ByVal value As Control)
                m_ContainerControl = value
            End Set
        End Property

        Public Sub New(ByVal group As PropertyGroup, ByVal containerControl As Control, ByVal ParamArray listOfProperties As ObjectProperty())
            _Group = group
            m_ContainerControl = containerControl
            _ListOfProperties.AddRange(listOfProperties)
        End Sub
    End Class

    ''' <summary>
    ''' Setting Cancel drops the whole group from the UI.
    ''' </summary>
    Public Class PropertyGroupGeneratingEventArgs : Inherits CancelEventArgs
        Public ReadOnly Property Group() As PropertyGroup

        Public ReadOnly Property ListOfProperties As New List(Of ObjectProperty)
        Private m_ContainerControl As Control
        Public Property ContainerControl As Control
            Get
                Return m_ContainerControl
            End Get
            Set(ByVal value As Control)
                m_ContainerControl = value
            End Set
        End Property

        Public Sub New(ByVal group As PropertyGroup, ByVal containerControl As Control, ByVal ParamArray listOfProperties As ObjectProperty())
            _Group = group
            m_ContainerControl = containerControl
            _ListOfProperties.AddRange(listOfProperties)
        End Sub
    End Class
End Namespace
