' Wraps each named group of property editors in an auto-sizing GroupBox titled with the group
' name; unnamed groups are returned as they are.
Namespace UIGeneration
Public Class GroupBoxUIStyler
    Inherits UIGroupStyler

    Private m_PropertyContainerPadding As System.Windows.Forms.Padding
    Private m_InterGroupSpacing As Integer

    Public Property PropertyContainerPadding As System.Windows.Forms.Padding
        Get
            Return m_PropertyContainerPadding
        End Get
        Set(value As System.Windows.Forms.Padding)
            m_PropertyContainerPadding = value
        End Set
    End Property

    Public Property InterGroupSpacing As Integer
        Get
            Return m_InterGroupSpacing
        End Get
        Set(value As Integer)
            m_InterGroupSpacing = value
        End Set
    End Property

    Public Overrides Function StyleGroup(uiBuilder As DynamicUIBuilder, propertyEditorsContainer As Windows.Forms.Control, propGroup As Braretix.Shared.Properties.PropertyGroup) As Windows.Forms.Control
        ' Groups with a Nothing or empty name get no frame, so they sit directly in the root
        ' table.
        If String.IsNullOrEmpty(propGroup.Name) Then
            Return propertyEditorsContainer
        End If
        Dim gb As New GroupBox
        With gb
            .AutoSize = True
            .AutoSizeMode = AutoSizeMode.GrowAndShrink
            .Dock = DockStyle.Top
            ' Only the bottom margin is set, so InterGroupSpacing is the gap below each frame;
            ' both this setting and the padding default to zero.
            .Margin = New System.Windows.Forms.Padding(0, 0, 0, InterGroupSpacing)
            .Padding = PropertyContainerPadding
            .Text = propGroup.Name
        End With
        ' The editors fill the box's client area inside PropertyContainerPadding.
        propertyEditorsContainer.Dock = DockStyle.Fill
        gb.Controls.Add(propertyEditorsContainer)
        Return gb

    End Function
End Class
End Namespace
