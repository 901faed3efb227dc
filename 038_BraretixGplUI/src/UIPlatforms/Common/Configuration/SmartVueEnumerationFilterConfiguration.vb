' Dialog base that lets the user pick which enumeration members a SmartVue scene filters on, then
' writes that choice back into the scene. Each subclass supplies the configurator control through
' a factory method that the constructor calls, and the Scene setter hands the scene on to that
' control. On load, the scene's stored selection bits check the matching list items. OK rebuilds
' the selection and the scene's filter text, but only while the availability filter reports no
' error, and then closes.
Imports Braretix.Gpl.Model.Configuration.Common
Imports Braretix.Shared.Tools
Imports Braretix.Win.Forms

Namespace UIPlatforms.Common.Configuration
    Public MustInherit Class SmartVueEnumerationFilterConfiguration
        Inherits Form

        ''' <summary>
        ''' Must be assigned through Scene before the form loads, because Load and the OK path read
        ''' it without a null check.
        ''' </summary>
        Private m_Scene As SmartVueScene
        ' Design time cannot handle generics
        Private WithEvents m_SmartVueEnumerationFilterConfigurator1 As SmartVueEnumerationFilterConfigurator
        Private WithEvents m_HelpProvider As New Braretix.Win.Forms.HelpProvider()

        ''' <summary>
        ''' Each subclass implements this to supply the concrete configurator; the constructor calls
        ''' it once, after the designer controls exist.
        ''' </summary>
        Protected MustOverride Function CreateSmartVueEnumerationFilterConfigurator() As SmartVueEnumerationFilterConfigurator

        Public Sub New()

            ' This call is required by the designer.
            InitializeComponent()

            InitializeSmartVueEnumerationFilterConfigurator()

            ' Add any initialization after the InitializeComponent() call.

        End Sub

        ''' <summary>
        ''' Creates the configurator, places it at fixed bounds and adds it to the form; its Scene
        ''' stays empty until the Scene property is set.
        ''' </summary>
        Protected Overridable Sub InitializeSmartVueEnumerationFilterConfigurator()
            m_SmartVueEnumerationFilterConfigurator1 = CreateSmartVueEnumerationFilterConfigurator()

            ' 
            ' m_SmartVueEnumerationFilterConfigurator1
            ' 
            m_SmartVueEnumerationFilterConfigurator1.Location = New System.Drawing.Point(3, 2)
            m_SmartVueEnumerationFilterConfigurator1.Name = "SmartVueEnumerationFilterConfigurator1"
            m_SmartVueEnumerationFilterConfigurator1.Scene = Nothing
            m_SmartVueEnumerationFilterConfigurator1.Size = New System.Drawing.Size(365, 235)
            m_SmartVueEnumerationFilterConfigurator1.TabIndex = 1

            Me.Controls.Add(m_SmartVueEnumerationFilterConfigurator1)
        End Sub

        ' Necessary to avoid using it with WithEvent
        Protected ReadOnly Property SmartVueEnumerationFilterConfigurator1 As SmartVueEnumerationFilterConfigurator
            Get
                Return m_SmartVueEnumerationFilterConfigurator1
            End Get
        End Property

        Public Property Scene() As SmartVueScene
            Get
                Return m_Scene
            End Get
            Set(ByVal value As SmartVueScene)
                m_Scene = value
                ' Gives the configurator the same scene object, so the list and the dialog edit
                ' one scene.
                SmartVueEnumerationFilterConfigurator1.Scene = value
            End Set
        End Property

        ''' <summary>
        ''' Subclasses call this to attach a help topic id, so the help button opens the
        ''' application's help file at that topic.
        ''' </summary>
        Protected Sub ConfigureHelp(helpKeywordTopicId As String)
            m_HelpProvider.SetHelpKeyword(Me, helpKeywordTopicId)
            m_HelpProvider.SetHelpNavigator(Me, HelpNavigator.TopicId)
            m_HelpProvider.ShowHelpOnHelpButtonClicked = True
            m_HelpProvider.HelpNamespace = GplApplication.GetHelpFileNamePath()
            HelpButton = True
        End Sub

        Private Sub SmartVueEnumerationFilterConfiguration_Load(sender As Object, e As EventArgs) Handles MyBase.Load
            ' The availability filter is saved when the form loads, and Cancel is called when the
            ' form closes, whichever button closed it.
            m_SmartVueEnumerationFilterConfigurator1.AvailabilityFilter.Save()

            ' Check the members accordingly
            Dim lastNegativeIndex As Integer = m_SmartVueEnumerationFilterConfigurator1.EnumMembers.Items.Count

            ' Bit positions map one to one onto list item indices, and bits beyond the last item
            ' are skipped; e.g. bits 1,0,1 with three items check items 0 and 2.
            For pos As Integer = 0 To m_Scene.EnumerationFilterSelection.Value.Bits.Count - 1
                If m_Scene.EnumerationFilterSelection.Value.Bits(pos).Value AndAlso pos < lastNegativeIndex Then
                    m_SmartVueEnumerationFilterConfigurator1.EnumMembers.SetItemCheckState(pos, CheckState.Checked)
                End If
            Next
        End Sub

        Private Sub SmartVueEnumerationFilterConfiguration_FormClosed(sender As Object, e As FormClosedEventArgs) Handles MyBase.FormClosed
            m_SmartVueEnumerationFilterConfigurator1.AvailabilityFilter.Cancel()
        End Sub

        Private Sub OK_Button_Click(sender As Object, e As EventArgs) Handles OK_Button.Click
            ' While the availability filter reports an error, OK does nothing and the dialog stays
            ' open.
            If Not SmartVueEnumerationFilterConfigurator1.AvailabilityFilter.IsInError Then
                SaveFilterConfiguration()

                DialogResult = DialogResult.OK
                Me.Close()
            End If
        End Sub

        Private Sub Cancel_Button_Click(sender As Object, e As EventArgs) Handles Cancel_Button.Click
            DialogResult = DialogResult.Cancel
            Me.Close()
        End Sub

        Private Sub SaveFilterConfiguration()
            ' This value is kept when the enumeration filter is disabled, so the scene's text then
            ' reads No Filters.
            Dim filterText As String = "No Filters"

            ' Save Availability filter
            m_SmartVueEnumerationFilterConfigurator1.AvailabilityFilter.Save()

            If (m_Scene.EnableEnumerationFilter.Value) Then
                Dim iconRange As SmartVueIconRange = m_Scene.EnumerationFilterIconRange.Value

                If m_Scene.IsStaticEnumerationFilter.Value Then
                    ' Reset the filter configuration
                    m_Scene.EnumerationFilterSelection.Value.Reset()
                    Dim filter As String = String.Empty

                    ' Add Filter configuration
                    For Each pos As Integer In m_SmartVueEnumerationFilterConfigurator1.EnumMembers.CheckedIndices
                        ' Joins the checked item texts with semicolons, e.g. items A and C at
                        ' indices 0 and 2 give A;C and set bits 0 and 2; with nothing checked the
                        ' text stays empty.
                        If (String.IsNullOrEmpty(filter)) Then
                            filter = m_SmartVueEnumerationFilterConfigurator1.EnumMembers.Items(pos)
                        Else
                            filter = filter & ";" & m_SmartVueEnumerationFilterConfigurator1.EnumMembers.Items(pos)
                        End If

                        ' Enable the corresponding filter
                        m_Scene.EnumerationFilterSelection.Value.Bits(pos).Value = True
                    Next

                    m_Scene.EnumerationFilterSelection.Save()
                    filterText = filter
                Else
                    ' A non-static filter takes its text from the filter register's name instead
                    ' of from the list.
                    Dim filterRegister As SmartVueRegister = m_Scene.FilterRegister.Value
                    filterText = filterRegister.Name.Value
                End If

                ' Apply icon range
                If iconRange <> SmartVueIconRange.None Then
                    ' Prefixes the icon range's enum description in brackets, e.g. description X
                    ' and filter A;C give [X]:A;C.
                    filterText = String.Format("[{0}]:{1}", EnumTools.GetEnumMemberDescription(GetType(SmartVueIconRange), iconRange), filterText)
                End If
            End If

            m_Scene.TextFilter.Value = filterText
        End Sub

    End Class
End Namespace
