' Lets the user pick a member of an enumeration from the type files returned by DrfManager, in
' three linked steps: the combo box chooses a file, lvwEnums lists that file's enumerations, and
' lvwValues lists the chosen enumeration's members. Each selection-change handler reloads the next
' list down, and forcing the first item selected passes the choice onward. A caller can preset
' SelectedEnumeration (or SelectedFile then SelectedEnumIndex) and SelectedMemberIndex before
' showing the form, and Load restores that choice through SelectCurrentValue. The m_Loading flag
' mutes the handlers while lists are filled by code.
Imports Braretix.Network.Data.Lon.Drf

Public Class EnumerationPicker
#Region "Private Variables"
    Private m_TypeFiles As List(Of TypeFile)
    Private m_SelectedFile As TypeFile
    ''' <summary>
    ''' Enumerations of the selected file keyed by the integer shown in lvwEnums' second column;
    ''' replaced on each LoadEnumerations.
    ''' </summary>
    Private m_CurrentEnums As Dictionary(Of Integer, EnumerationInfo)
    Private m_SelectedEnumeration As EnumerationInfo
    Private m_CurrentValues As Dictionary(Of Integer, EnumMemberInfo)
    ''' <summary>
    ''' Key of the chosen member within m_CurrentValues, or -1 when the user leaves lvwValues with
    ''' no selection.
    ''' </summary>
    Private m_SelectedMemberIndex As Integer
    ''' <summary>
    ''' While True, the three SelectedIndexChanged handlers return at once, so filling lists or
    ''' setting indexes from code does not cascade reloads.
    ''' </summary>
    Private m_Loading As Boolean
#End Region

#Region "Public Properties"
    Public Property SelectedFile() As TypeFile
        Get
            Return m_SelectedFile
        End Get
        Set(ByVal value As TypeFile)
            m_SelectedFile = value
        End Set
    End Property
    ''' <summary>
    ''' Keeps file and enumeration consistent: setting an enumeration also switches to the file that
    ''' owns it, and Nothing clears both.
    ''' </summary>
    Public Property SelectedEnumeration() As EnumerationInfo
        Get
            Return m_SelectedEnumeration
        End Get
        Set(ByVal value As EnumerationInfo)
            m_SelectedEnumeration = value
            If value IsNot Nothing Then
                m_SelectedFile = value.TypeFile
            Else
                m_SelectedFile = Nothing
            End If
        End Set
    End Property
    ''' <summary>
    ''' Reads 0 when no enumeration is chosen; setting it looks the index up in the current file and
    ''' does nothing when no file is set, so SelectedFile must be assigned first.
    ''' </summary>
    Public Property SelectedEnumIndex() As Integer
        Get
            If m_SelectedEnumeration Is Nothing Then
                Return 0
            End If
            Return m_SelectedEnumeration.EnumIndex
        End Get
        Set(ByVal value As Integer)
            If m_SelectedFile IsNot Nothing Then
                m_SelectedEnumeration = m_SelectedFile.GetEnumerationInfo(value)
            End If
        End Set
    End Property
    Public Property SelectedMemberIndex() As Integer
        Get
            Return m_SelectedMemberIndex
        End Get
        Set(ByVal value As Integer)
            m_SelectedMemberIndex = value
        End Set
    End Property
#End Region

#Region "Form Methods"
    Private Sub EnumerationPicker_Load(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles MyBase.Load
        ' Enumerations sort by name in column 0, members by the key in column 1; later Sort calls
        ' reuse these settings.
        lvwEnums.SortColumn(0, Braretix.Win.Controls.ColumnSortOrder.Ascending, True)
        lvwValues.SortColumn(1, Braretix.Win.Controls.ColumnSortOrder.Ascending, True)

        LoadTypeFiles()
        ' A preset file is restored with its enumeration and member; otherwise choosing the first
        ' file fires the combo handler, which loads its enumerations.
        If m_SelectedFile IsNot Nothing Then
            SelectCurrentValue()
        ElseIf m_TypeFiles.Count > 0 Then
            cboTypeFile.SelectedIndex = 0
        End If
    End Sub

    Private Sub LoadTypeFiles()
        m_Loading = True
        cboTypeFile.Items.Clear()
        ' The combo is filled in the same order as m_TypeFiles, so a combo index maps straight to
        ' a list index.
        m_TypeFiles = DrfManager.GetAllFiles(Of TypeFile)(False)
        For Each tofi As TypeFile In m_TypeFiles
            cboTypeFile.Items.Add(tofi.Name)
        Next tofi
        m_Loading = False
    End Sub

    Private Sub LoadEnumerations()
        lvwEnums.Items.Clear()
        If m_SelectedFile Is Nothing Then
            Exit Sub
        End If
        lvwEnums.BeginUpdate()
        m_CurrentEnums = m_SelectedFile.GetAllEnumerations()
        Dim lviItem As ListViewItem
        For Each enumInfo In m_CurrentEnums
            lviItem = lvwEnums.Items.Add(enumInfo.Value.EnumName)
            lviItem.Tag = enumInfo.Value
            lviItem.SubItems.Add(CStr(enumInfo.Key))
            lviItem.SubItems(1).Tag = enumInfo.Key
        Next enumInfo
        lvwEnums.Sort()
        lvwEnums.EndUpdate()
        ' force first item selection
        If m_CurrentEnums.Count > 0 Then
            ' Outside SelectCurrentValue this fires lvwEnums_SelectedIndexChanged, which loads the
            ' members of that first enumeration.
            lvwEnums.Items(0).Selected = True
        Else
            ' No selection event fires for an empty list, so the member list is cleared
            ' explicitly.
            m_SelectedEnumeration = Nothing
            LoadEnumerationMembers()
        End If
    End Sub

    Private Sub LoadEnumerationMembers()
        lvwValues.Items.Clear()
        If m_SelectedEnumeration Is Nothing Then
            Exit Sub
        End If
        m_CurrentValues = m_SelectedEnumeration.Members
        lvwValues.BeginUpdate()
        Dim lviValue As ListViewItem
        For Each enumMemberInfo In m_CurrentValues
            lviValue = lvwValues.Items.Add(enumMemberInfo.Value.FriendlyMemberName)
            lviValue.SubItems.Add(CStr(enumMemberInfo.Key))
            lviValue.SubItems(1).Tag = enumMemberInfo.Key
        Next enumMemberInfo
        lvwValues.Sort()
        lvwValues.EndUpdate()

        ' force selection
        If m_CurrentValues.Count > 0 Then
            lvwValues.Items(0).Selected = True
        End If
    End Sub

    Private Sub SelectCurrentValue()
        m_Loading = True

        ' IndexOf gives -1 when the preset file is not among the loaded files, leaving the combo
        ' with no selection.
        cboTypeFile.SelectedIndex = m_TypeFiles.IndexOf(m_SelectedFile)
        LoadEnumerations()
        lvwEnums.SelectedItems.Clear()
        If m_SelectedEnumeration IsNot Nothing Then
            For Each lviItem As ListViewItem In lvwEnums.Items
                ' Matches by EnumIndex rather than by object, so an EnumerationInfo obtained
                ' elsewhere still finds its row.
                If DirectCast(lviItem.Tag, EnumerationInfo).EnumIndex = m_SelectedEnumeration.EnumIndex Then
                    lviItem.Selected = True
                    lviItem.EnsureVisible()
                    Exit For
                End If
            Next lviItem
        End If
        ' When the preset enumeration is absent or was Nothing, falls back to the first row and
        ' records it, since the muted handler will not.
        If (lvwEnums.Items.Count > 0) AndAlso (lvwEnums.SelectedItems.Count = 0) Then
            m_SelectedEnumeration = DirectCast(lvwEnums.Items(0).Tag, EnumerationInfo)
            lvwEnums.Items(0).Selected = True
            lvwEnums.Items(0).EnsureVisible()
        End If

        LoadEnumerationMembers()
        lvwValues.SelectedItems.Clear()

        For Each lviValue As ListViewItem In lvwValues.Items
            ' Column 1's Tag holds the integer member key set in LoadEnumerationMembers.
            If lviValue.SubItems(1).Tag = m_SelectedMemberIndex Then
                lviValue.Selected = True
                lviValue.EnsureVisible()
                Exit For
            End If
        Next lviValue
        ' Same fallback for members: if the preset index is not found, the first member becomes
        ' the selection and its key is stored.
        If (lvwValues.Items.Count > 0) AndAlso (lvwValues.SelectedItems.Count = 0) Then
            m_SelectedMemberIndex = CInt(lvwValues.Items(0).SubItems(1).Tag)
            lvwValues.Items(0).Selected = True
            lvwValues.Items(0).EnsureVisible()
        End If
        m_Loading = False
    End Sub

    Private Sub cboTypeFile_SelectedIndexChanged(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles cboTypeFile.SelectedIndexChanged
        If m_Loading Then
            Exit Sub
        End If
        m_SelectedFile = m_TypeFiles(cboTypeFile.SelectedIndex)
        LoadEnumerations()
    End Sub

    Private Sub lvwEnums_SelectedIndexChanged(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles lvwEnums.SelectedIndexChanged
        If m_Loading Then
            Exit Sub
        End If
        If lvwEnums.SelectedItems.Count = 0 Then
            m_SelectedEnumeration = Nothing
        Else
            m_SelectedEnumeration = DirectCast(lvwEnums.SelectedItems(0).Tag, EnumerationInfo)
        End If
        LoadEnumerationMembers()
    End Sub

    Private Sub lvwValue_SelectedIndexChanged(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles lvwValues.SelectedIndexChanged
        If m_Loading Then
            Exit Sub
        End If
        If lvwValues.SelectedItems.Count = 0 Then
            ' An empty selection is reported as -1 rather than keeping the previous key.
            m_SelectedMemberIndex = -1
        Else
            m_SelectedMemberIndex = CInt(lvwValues.SelectedItems(0).SubItems(1).Tag)
        End If
    End Sub

    Public Sub SetHelpFileContext(ByVal helpFilePath As String, ByVal helpTopicId As String)
        ' Pressing F1 or the caption help button then opens helpTopicId in the given help file.
        HelpProvider1.HelpNamespace = helpFilePath
        HelpProvider1.SetHelpNavigator(Me, HelpNavigator.TopicId)
        HelpProvider1.SetHelpKeyword(Me, helpTopicId)
        Me.HelpButton = True
    End Sub
#End Region
End Class
