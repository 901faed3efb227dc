' Applies a skin to the application's main window and registers images, colors and flags with
' CustomizablePropertyManager for many other components, then undoes part of that on demand. The
' constructor builds a tree of appearance managers from fixed colors. Register runs
' ExecuteActions, which fills the shared property store, loads bitmaps through per-name caches and
' pushes appearances onto toolbars, docked panes, ribbon groups and the MDI manager. Unregister
' clears the store, detaches the resize handler, switches styles to Office2003, resets pane
' settings and puts back dock tab images from the DockControlImages backup when that lookup
' returns one. Replaced bitmaps are collected and disposed only after their replacements have been
' assigned.
Imports Braretix.Gpl.Skin.Actions
Imports Infragistics.Win
Imports Infragistics.Win.UltraWinToolbars
Imports Infragistics.Win.UltraWinTree
Imports Infragistics.Win.UltraWinStatusBar
Imports Infragistics.Win.UltraWinExplorerBar
Imports Infragistics.Win.UltraWinDock

Imports System.ComponentModel
Imports Braretix.Shared
Imports Braretix.Shared.Runtime
Imports Braretix.Shared.Tools
Imports Braretix.Gpl
Imports Braretix.Gpl.Skin
Imports Braretix.Gpl.UI
Imports Braretix.Gpl.UI.Forms

Namespace Global.Braretix.Gpl.Skin
    Partial Public Class SkinApplication
        Implements IApplicationExtension

        Public Delegate Function ConversionImageDelegate(ByVal value As Bitmap) As Bitmap


#Region " Private Members "
        ''' <summary>
        ''' Set once in the constructor and never replaced. Every lookup of toolbars, dock manager,
        ''' status bar, MDI manager and error list goes through it, so it must be non-null before
        ''' InitializeActions runs.
        ''' </summary>
        Private m_Application As GplApplication
        ''' <summary>
        ''' Declared WithEvents, so assigning a form here hooks m_Main_Resize to that form and
        ''' assigning Nothing unhooks it. The constructor and Register assign the main form;
        ''' Unregister clears it before reversing the skin.
        ''' </summary>
        Private WithEvents m_Main As System.Windows.Forms.Form

        Private m_ForceSet As Boolean = False

        ''' <summary>
        ''' Selection highlight, alpha 255 with red 179, green 208, blue 250. Read through
        ''' SelectedColor by the selected-object manager, the network explorer's selected node and
        ''' the resource view grid's selection.
        ''' </summary>
        Private m_SelectedObjectColor As Color = Color.FromArgb(255, 179, 208, 250)
        ''' <summary>
        ''' Hot-tracking highlight, alpha 255 with red 214, green 227, blue 246. Read through
        ''' HotTrackColor by the hot-tracking manager and the network explorer's hot-track node
        ''' color.
        ''' </summary>
        Private m_HotTracktColor As Color = Color.FromArgb(255, 214, 227, 246)
        ''' <summary>
        ''' Dark header color, red 54, green 66, blue 82. Used for the window head manager, the
        ''' trend log status bar and header, and, with its alpha lowered to 50, the thumbnail box
        ''' region.
        ''' </summary>
        Private m_HeadBackColor As Color = Color.FromArgb(255, 54, 66, 82)
        ''' <summary>
        ''' The three-argument FromArgb gives alpha 255, so this is opaque red, green and blue 224.
        ''' It backs MainFormBackColor, which feeds the MDI manager, the text document view and the
        ''' graphics editor background.
        ''' </summary>
        Private m_MainFormBackColor As Color = Color.FromArgb(224, 224, 224)
        ''' <summary>
        ''' Opaque grey 140, 140, 140. Passed as the third color to nearly every
        ''' UltraAppearanceManager built in InitializeActions and registered as the editor
        ''' background border color.
        ''' </summary>
        Private m_MainFormBorderColor As Color = Color.FromArgb(140, 140, 140)
        ''' <summary>
        ''' Opaque red 139, green 173, blue 96. Exposed read-only as BaseApplicationColor; it colors
        ''' the Options tool appearance and, when the matching flags are on, block images in menus
        ''' and trees.
        ''' </summary>
        Private m_BaseApplicationColor As Color = Color.FromArgb(255, 139, 173, 96)
        ''' <summary>
        ''' Cache filled by GetApplicationImage, keyed by resource name. A name enters only when the
        ''' resource lookup returned a bitmap, so repeated calls hand back the same Bitmap instance.
        ''' </summary>
        Private m_ApplicationImages As New Dictionary(Of String, Bitmap)
        ''' <summary>
        ''' Holds Icon objects, not bitmaps. Filled only by GetTrendLogImage.
        ''' </summary>
        Private m_TrendLogImages As New Dictionary(Of String, Icon)
        ''' <summary>
        ''' Cache filled by GetMainImage. The same instances are shared by tools, pane tabs, ribbon
        ''' groups and registered properties, which is why RestoreImages checks this dictionary
        ''' before disposing a pane image.
        ''' </summary>
        Private m_MainImages As New Dictionary(Of String, Bitmap)
        ''' <summary>
        ''' Cache filled by GetBlockImage. Unlike the application and main caches, its entries are
        ''' never passed to RegisterImage.
        ''' </summary>
        Private m_BlockImages As New Dictionary(Of String, Bitmap)
        Private m_BlockImageForeColor As Color = Color.Black
#End Region

#Region "Public Members"
        ''' <summary>
        ''' All eight simple managers are created in InitializeActions. The setters are public, but
        ''' the composite managers below receive these instances at construction time, so replacing
        ''' one of these properties later changes only the direct Execute calls made from this
        ''' class.
        ''' </summary>
        Public Property ActionToChangeNormalObjectAppearance() As Actions.UltraAppearanceManager
        Public Property ActionToChangeSelectedObjectAppearance() As Actions.UltraAppearanceManager
        Public Property ActionToChangeHotTrackingObjectAppearance() As Actions.UltraAppearanceManager
        Public Property ActionToChangeWindowHeadAppearance() As Actions.UltraAppearanceManager
        Public Property ActionToChangeMainFormBackAppearance() As Actions.UltraAppearanceManager
        Public Property ActionToChangeTabSplitterAppearance() As Actions.UltraAppearanceManager
        Public Property ActionToChangeObjectToBasicApplicationAppearance() As Actions.UltraAppearanceManager
        Public Property ActionToChangeHotTrackTabAppearance() As Actions.UltraAppearanceManager

        Public Property WindowBackgroundColorManager() As Actions.WindowBackgroundAppearanceManager

        ''' <summary>
        ''' Composite managers built from the simple ones. ActionToChangeWindowAppearances holds
        ''' seven of them and is the manager that ExecuteActions runs against the main form and the
        ''' print preview dialog.
        ''' </summary>
        Public Property ActionToChangeMdiWindowAppearances() As Actions.MdiWindowsManager
        Public Property ActionToChangeDockedWindowAppearances() As Actions.UltraDockWindowsManager
        Public Property ActionToChangeToolbarsAppearances() As Actions.UltraToolBarsAppearancesManager
        Public Property ActionToChangeTabControlApperances() As Actions.UltraTabAppearancesManager
        Public Property ActionToChangeTreeControlAppearances() As Actions.UltraTreeAppearancesManager
        Public Property ActionToChangeWindowAppearances() As Actions.WindowAppearancesManager
        Public Property ActionToChangeExplorerAppearances() As Actions.UltraExplorerBarAppearancesManager
        Public Property ActionToChangeStatusBarAppearances() As Actions.UltraStatusBarAppearancesManager

        ''' <summary>
        ''' Read while Register runs. The menu and tree flags decide whether
        ''' SetApplicationRunTimeImages registers block image colors, and the shape flag decides
        ''' whether GetBlockConvertedImage recolors or only clones. Changing them after Register has
        ''' no effect until the next Register.
        ''' </summary>
        Public Property ChangeBlockImageColorInMenu As Boolean = True
        Public Property ChangeBlockImageColorInShape As Boolean = True
        Public Property ChangeBlockImageColorInTree As Boolean = True

        ''' <summary>
        ''' Read-only; the backing field is never reassigned in the shown code, so the value is
        ''' fixed for the instance's lifetime.
        ''' </summary>
        Public ReadOnly Property BaseApplicationColor() As Color
            Get
                Return Me.m_BaseApplicationColor
            End Get
        End Property
#End Region

#Region "Constructor"
        ''' <summary>
        ''' Field initializers, including the color fields and the empty caches, run right after
        ''' MyBase.New and before this body, so InitializeActions already sees the final colors.
        ''' </summary>
        Public Sub New(ByVal app As Braretix.Gpl.UI.GplApplication)
            MyBase.New()

            ' Must come before InitializeActions, which reads Me.Application.MainForm when it
            ' builds the MDI manager.
            Me.m_Application = app
            Me.m_Main = Me.m_Application.MainForm

            ' Builds all managers now, so GetExplorerImages loads its six application images at
            ' construction rather than at Register.
            Me.InitializeActions()
        End Sub

        ''' <summary>
        ''' Builds the simple managers first because each composite manager takes them as
        ''' constructor arguments. The composites are ordered so that any manager passed into
        ''' another already exists: the tree manager before the docked-window manager, and every
        ''' composite before WindowAppearancesManager.
        ''' </summary>
        Private Sub InitializeActions()
            ' A local manager of white, black and light grey, used only for the tab control
            ' manager. It is the only simple manager here that does not take MainFormBorderColor.
            Dim myBlack As New Actions.UltraAppearanceManager(Color.White, Color.Black, Color.LightGray, Infragistics.Win.GradientStyle.None)
            Me.ActionToChangeNormalObjectAppearance = New Actions.UltraAppearanceManager(Color.White, Color.Black, MainFormBorderColor, Infragistics.Win.GradientStyle.None)
            ' Worked value: SelectedColor is alpha 255, red 179, green 208, blue 250, so this
            ' manager carries that blue with black as its second color and grey 140 as its third.
            Me.ActionToChangeSelectedObjectAppearance = New Actions.UltraAppearanceManager(SelectedColor, Color.Black, MainFormBorderColor, Infragistics.Win.GradientStyle.None)
            Me.ActionToChangeHotTrackingObjectAppearance = New Actions.UltraAppearanceManager(HotTrackColor, Color.Black, MainFormBorderColor, Infragistics.Win.GradientStyle.None)
            ' The only simple manager with white as its second color, paired with the dark
            ' HeadBackColor. The status bar manager and the quick access toolbar reuse it.
            Me.ActionToChangeWindowHeadAppearance = New Actions.UltraAppearanceManager(HeadBackColor, Color.White, MainFormBorderColor, Infragistics.Win.GradientStyle.None)
            Me.ActionToChangeMainFormBackAppearance = New Actions.UltraAppearanceManager(MainFormBackColor, Color.Black, MainFormBorderColor, Infragistics.Win.GradientStyle.None)
            ' Passes LightGray for both of its first two colors.
            Me.ActionToChangeTabSplitterAppearance = New Actions.UltraAppearanceManager(Color.LightGray, Color.LightGray, MainFormBorderColor, Infragistics.Win.GradientStyle.None)
            ' Pairs the green BaseApplicationColor with white. ExecuteActions applies it to the
            ' Options tool's small appearance.
            Me.ActionToChangeObjectToBasicApplicationAppearance = New Actions.UltraAppearanceManager(BaseApplicationColor, Color.White, MainFormBorderColor, Infragistics.Win.GradientStyle.None)

            Me.ActionToChangeHotTrackTabAppearance = New Actions.UltraAppearanceManager(Color.LightGray, Color.Black, MainFormBorderColor, Infragistics.Win.GradientStyle.None)

            ' The status bar is styled entirely through the window head manager, so it follows any
            ' change to HeadBackColor.
            Me.ActionToChangeStatusBarAppearances = New Actions.UltraStatusBarAppearancesManager(Me.ActionToChangeWindowHeadAppearance)
            ' Receives this SkinApplication, three simple managers, the main form taken from
            ' Application and MainFormBackColor.
            Me.ActionToChangeMdiWindowAppearances = New Actions.MdiWindowsManager(Me, Me.ActionToChangeNormalObjectAppearance, Me.ActionToChangeMainFormBackAppearance, Me.ActionToChangeHotTrackTabAppearance, Me.Application.MainForm, Me.MainFormBackColor)
            ' Receives this instance as well as the normal, selected and hot-tracking managers.
            ' ExecuteActions sets its NodeImages property around one call.
            Me.ActionToChangeTreeControlAppearances = New Actions.UltraTreeAppearancesManager(Me.ActionToChangeNormalObjectAppearance, Me.ActionToChangeSelectedObjectAppearance, Me.ActionToChangeHotTrackingObjectAppearance, Me)
            ' Built from the tree manager just created on the line above and the tab splitter
            ' manager, so it must follow them.
            Me.ActionToChangeDockedWindowAppearances = New Actions.UltraDockWindowsManager(Me.ActionToChangeTreeControlAppearances, Me.ActionToChangeTabSplitterAppearance)

            ' Receives this instance and the window head manager in addition to the normal,
            ' selected and hot-tracking managers.
            Me.ActionToChangeToolbarsAppearances = New Actions.UltraToolBarsAppearancesManager(Me, Me.ActionToChangeNormalObjectAppearance, Me.ActionToChangeSelectedObjectAppearance, Me.ActionToChangeHotTrackingObjectAppearance, Me.ActionToChangeWindowHeadAppearance)
            ' Uses the local myBlack manager as its first manager instead of the normal-object
            ' manager, and passes DefaultableBoolean.True as its last argument.
            Me.ActionToChangeTabControlApperances = New Actions.UltraTabAppearancesManager(myBlack, Me.ActionToChangeSelectedObjectAppearance, Me.ActionToChangeHotTrackingObjectAppearance, Infragistics.Win.DefaultableBoolean.True)
            ' GetExplorerImages runs here, so six application images enter the image cache during
            ' construction.
            Me.ActionToChangeExplorerAppearances = New Actions.UltraExplorerBarAppearancesManager(Me.ActionToChangeNormalObjectAppearance, Me.ActionToChangeSelectedObjectAppearance, Me.ActionToChangeHotTrackingObjectAppearance, Me.GetExplorerImages)

            ' Created last because it aggregates seven of the managers built above.
            Me.ActionToChangeWindowAppearances = New Actions.WindowAppearancesManager(Me.ActionToChangeToolbarsAppearances, Me.ActionToChangeTabControlApperances, Me.ActionToChangeTreeControlAppearances, Me.ActionToChangeExplorerAppearances, Me.ActionToChangeStatusBarAppearances, Me.ActionToChangeMdiWindowAppearances, Me.ActionToChangeDockedWindowAppearances)
            ' Built with Color.White as its only argument.
            Me.WindowBackgroundColorManager = New Actions.WindowBackgroundAppearanceManager(Color.White)
        End Sub
#End Region

#Region " Public Properties "
        ''' <summary>
        ''' Returns the application passed to the constructor; the skin never replaces it.
        ''' </summary>
        Public ReadOnly Property Application() As Braretix.Gpl.UI.GplApplication
            Get
                Return Me.m_Application
            End Get
        End Property

        Public ReadOnly Property HotTrackColor() As Color
            Get
                Return Me.m_HotTracktColor
            End Get
        End Property


        Public ReadOnly Property SelectedColor() As Color
            Get
                Return Me.m_SelectedObjectColor
            End Get
        End Property

        Public ReadOnly Property HeadBackColor() As Color
            Get
                Return Me.m_HeadBackColor
            End Get
        End Property

        Public ReadOnly Property MainFormBackColor() As Color
            Get
                Return Me.m_MainFormBackColor
            End Get
        End Property

        Public ReadOnly Property MainFormBorderColor() As Color
            Get
                Return Me.m_MainFormBorderColor
            End Get
        End Property

        ''' <summary>
        ''' Always returns Color.Black. SetResourceImages and GetBlockConvertedImage both read this
        ''' property.
        ''' </summary>
        Public ReadOnly Property BlockImageForeColor() As Color
            Get
                Return Color.Black
            End Get
        End Property
#End Region
#Region " Public Methods "

        ''' <summary>Set the application skinable.</summary>
        Public Sub Register() Implements IApplicationExtension.Register
            ' Stays False when the check throws, so a failure in IPComponentExist skips the whole
            ' skin instead of escaping Register.
            Dim isOk As Boolean = False
            Try
                ' If the assembly that holds the checked type cannot be loaded, the failure can
                ' surface while the method is being prepared, at this call, rather than inside the
                ' method's own Try; this outer Try covers that case.
                isOk = IPComponentExist()
            Catch ex As Exception

            End Try

            ' When the check fails, Register does nothing at all: no properties are registered and
            ' no appearances change.
            If isOk Then

                ' Assigning the main form again re-hooks m_Main_Resize, which Unregister unhooked
                ' by setting this field to Nothing.
                Me.m_Main = Me.m_Application.MainForm
                ' All skin work, its order and its error handling live in ExecuteActions.
                Me.ExecuteActions()

            End If
        End Sub

        ''' <summary>Set the application unskinable.</summary>
        Public Sub Unregister() Implements IApplicationExtension.Unregister
            ' Reset the settings for all the Customizable properties
            CustomizablePropertyManager.CleanUp()

            ' Same guard as in Register, so reversal runs only when the checked type resolves.
            ' CleanUp on the line above runs regardless of this result.
            Dim isOk As Boolean = False
            Try
                isOk = IPComponentExist()
            Catch ex As Exception

            End Try

            If isOk Then
                Try
                    ' Cleared first so the resize handler no longer fires while the settings are
                    ' being reversed.
                    m_Main = Nothing
                    ' ReverseActions catches and logs its own failures step by step, so an
                    ' exception reaching the catch below comes from SaveComponentSettings.
                    Me.ReverseActions()

                    'Save the docking settings after the restore of the skin.
                    Me.m_Application.DockManager.SaveComponentSettings()

                Catch e As Exception
                    ' Failures are logged at Debug level on the GfxSkin logger and not rethrown,
                    ' so Unregister always returns normally.
                    NLog.LogManager.GetLogger("GfxSkin").Debug(e.ToString)
                End Try
            End If
        End Sub

        ''' <summary>
        ''' Returns True whenever the type reference below resolves and False when resolving it
        ''' throws inside this method. Register and Unregister both use it as their gate.
        ''' </summary>
        Private Function IPComponentExist() As Boolean
            Try
                ' The variable itself is never read; only whether resolving the type succeeds
                ' matters.
                Dim bacnetType As Type = GetType(Braretix.Gpl.UI.UIPlatforms.IP.BacnetIPLookupTableConfiguration)
                Return True
            Catch ex As Exception
                Return False
            End Try
        End Function

#End Region

#Region " Shared Methods "
        ''' <summary>
        ''' Returns the menu image for a shape, cached per shape type. The first call for a type
        ''' recolors the given image with the color stored under Block and BlockImageColorInMenu and
        ''' stores the result as ImageInMenu for that type; later calls for the same type return the
        ''' stored image and ignore sourceImage.
        ''' </summary>
        Private Shared Function GetConvertedImage(ByVal value As Object, ByVal sourceImage As Object) As Object
            Dim rectangularColoredImage As Image = TryCast(sourceImage, Image)
            Dim shape As Braretix.Gpl.Model.Shapes.Shape = TryCast(value, Braretix.Gpl.Model.Shapes.Shape)

            ' Both arguments arrive as Object, so a wrong type or Nothing in either one ends here
            ' with an ArgumentException.
            If rectangularColoredImage Is Nothing OrElse shape Is Nothing Then
                Throw New ArgumentException("The shape or image were not found in the arguments.")
            End If

            ' The cache key is the shape's runtime type, so two shapes of the same class share one
            ' converted image, while a subclass gets its own.
            If Braretix.Shared.Runtime.CustomizablePropertyManager.Exists(shape.GetType, "ImageInMenu") Then
                rectangularColoredImage = CType(Braretix.Shared.Runtime.CustomizablePropertyManager.GetPropertyValue(shape.GetType, "ImageInMenu"), Image)
            Else
                ' The cast throws when the image is an Image but not a Bitmap, for example a
                ' metafile.
                Dim sourceBitmap As Bitmap = CType(rectangularColoredImage, Bitmap)
                ' If no color was registered under BlockImageColorInMenu, the cast of Nothing to
                ' Color yields the default Color value, and that value is what ConvertToColor
                ' receives.
                rectangularColoredImage = Braretix.Shared.Tools.ImageTools.ConvertToColor(sourceBitmap, CType(Braretix.Shared.Runtime.CustomizablePropertyManager.GetPropertyValue(GetType(Braretix.Gpl.Model.Shapes.Blocks.Block), "BlockImageColorInMenu"), Color))

                ' Storing the result makes Exists true for this shape type, so the conversion runs
                ' at most once per type until the store is cleaned up.
                Braretix.Shared.Runtime.CustomizablePropertyManager.AddPropertyValue(shape.GetType, "ImageInMenu", rectangularColoredImage)
            End If

            Return rectangularColoredImage
        End Function

#End Region
#Region " Private Methods "
        ''' <summary>
        ''' Runs every skin step inside one Try, so the first exception ends all remaining steps and
        ''' is only logged. Properties are registered before any appearance is applied, so managers
        ''' and components that read CustomizablePropertyManager during Execute already see the skin
        ''' values.
        ''' </summary>
        Private Sub ExecuteActions()
            Try

                ' Runs first, before any image or property is registered.
                Me.SetActionDelegates()
                ' Must precede SetCustomizablePropertyData; it records the dock tab backups and
                ' registers the resource stores that later steps may read.
                Me.SetResourceImages()
                ' Registers colors, images and flags for the components, then asks the toolbox and
                ' code library to refresh their images.
                Me.SetCustomizablePropertyData()

                ' Has its own Try blocks, so a logging configuration problem does not stop
                ' ExecuteActions.
                Me.ChangeMessageLoggerImages()

                ' NodeImages is set only for the duration of the next Execute call, so the code
                ' library images reach the trees styled by the window appearance pass and no later
                ' pass.
                Me.ActionToChangeTreeControlAppearances.NodeImages = Me.GetCodeLibraryImages
                Me.ActionToChangeWindowAppearances.Execute(Me.m_Main, New Object() {})
                ' Reset right after the pass so later uses of the tree manager start without these
                ' images.
                Me.ActionToChangeTreeControlAppearances.NodeImages = Nothing

                'Options ToolBar Appearance for ShortKeys
                Dim optionsToolApp As ToolAppearances = Me.Application.ToolBars.Tools.Item("Options").SharedProps.AppearancesSmall

                ' The Options tool's small appearance gets the green base application color and
                ' its hot-track appearance the hot-tracking color; these two calls also override
                ' whatever SetToolImages later leaves on the normal appearance only if
                ' SetToolImages does not touch this tool's appearance.
                Me.ActionToChangeObjectToBasicApplicationAppearance.Execute(optionsToolApp.Appearance, New Object() {})
                Me.ActionToChangeHotTrackingObjectAppearance.Execute(optionsToolApp.HotTrackAppearance, New Object() {})

                ' Only the hot-track appearance of Quit is changed; its normal small appearance is
                ' left to SetToolImages.
                Me.ActionToChangeHotTrackingObjectAppearance.Execute(Me.Application.ToolBars.Tools.Item("Quit").SharedProps.AppearancesSmall.HotTrackAppearance, New Object() {})

                ' Styles the MDI manager separately from the main form pass above.
                Me.ActionToChangeMdiWindowAppearances.Execute(Me.Application.MdiManager, New Object() {})
                ' The print preview dialog goes through the same seven-manager pass as the main
                ' form.
                Me.ActionToChangeWindowAppearances.Execute(Me.Application.PrintPreviewDialog, New Object() {})
                ' Hides the dialog's window icon after the appearance pass.
                Me.Application.PrintPreviewDialog.ShowIcon = False

                ' Runs after the window pass, so the per-tool images and appearances it sets are
                ' the last ones applied to the tools.
                Me.SetToolImages()
                ' Replaces dock tab images; the old ones are disposed inside DockAreas after all
                ' panes have been handled.
                Me.DockAreas()
                ' Only groups that already show a collapsed image get a new one.
                Me.SetRibbonGroupImages()

                ' Create all TrendLog resource images
                Me.SetTrendLogImages()

            Catch ex As Exception
                ' Logged at Debug level on the GfxSkin logger and swallowed, so a failed skin
                ' leaves whatever steps already ran in place.
                NLog.LogManager.GetLogger("GfxSkin").Debug(ex.ToString)
            End Try
        End Sub


        ''' <summary>
        ''' Keys are fixed state names for collapsed and expanded groups in normal, selected and
        ''' hot-track states; each value is the application image of the same name, or Nothing when
        ''' that resource is missing.
        ''' </summary>
        Private Function GetExplorerImages() As Dictionary(Of String, Bitmap)
            Return New Dictionary(Of String, Bitmap) From
                {{"Collapsed", GetApplicationImage("Collapsed")},
                {"SelectedCollapsed", GetApplicationImage("SelectedCollapsed")},
                {"HotTrackCollapsed", GetApplicationImage("HotTrackCollapsed")},
                {"Expanded", GetApplicationImage("Expanded")},
                {"SelectedExpanded", GetApplicationImage("SelectedExpanded")},
                {"HotTrackExpanded", GetApplicationImage("HotTrackExpanded")}}
        End Function

        ''' <summary>
        ''' Loads the three notification images once and uses them in two places: the first history
        ''' logger target found in the logging configuration, and the error list's small image list.
        ''' </summary>
        Private Sub ChangeMessageLoggerImages()
            Dim notificationImages As Bitmap() = {GetApplicationImage("Information"), GetApplicationImage("Warning"), GetApplicationImage("CriticalError")}

            Try
                ' Only the first target of the history logger type is changed; Exit For stops the
                ' loop. When no such target exists, nothing is registered for it and the error
                ' list step still runs.
                For Each target As NLog.Targets.Target In NLog.LogManager.Configuration.AllTargets
                    If TypeOf target Is Braretix.Win.Runtime.NLogHistoryMessageLoggerTarget Then
                        'Put custom images for the Win.Runtime component (Win.Target) [used only here].
                        Braretix.Shared.Runtime.CustomizablePropertyManager.AddPropertyValue(GetType(Braretix.Win.Runtime.NLogHistoryMessageLoggerTarget), "Images", notificationImages)
                        ' The message history logo comes straight from the resource property, not
                        ' through the image cache, so it is not passed to RegisterImage.
                        Braretix.Shared.Runtime.CustomizablePropertyManager.AddPropertyValue(GetType(Braretix.Win.Runtime.NLogHistoryMessageLoggerTarget), "Icon", My.Resources.Graphics.ApplicationImages.MessageHistoryLogo)
                        Braretix.Shared.Runtime.CustomizablePropertyManager.AddPropertyValue(GetType(Win.Runtime.ExceptionInfoViewer), "Icon", My.Resources.Graphics.ApplicationImages.ExceptionViewerLogo)
                        Braretix.Shared.Runtime.CustomizablePropertyManager.AddPropertyValue(GetType(Braretix.Win.Runtime.NLogHistoryMessageLoggerTarget), "ShowInTaskbar", False)
                        'Apply the changes.
                        CType(target, Braretix.Win.Runtime.NLogHistoryMessageLoggerTarget).ChangeImages()
                        ' Leaving the loop here means a second target of the same type keeps its
                        ' previous images.
                        Exit For
                    End If
                Next

            Catch ex As Exception
                NLog.LogManager.GetLogger("GfxSkin").Debug(ex.ToString)
            End Try

            ' A separate Try, so a failure while updating the logger target does not stop the
            ' error list update.
            Try
                Me.Application.ErrorList.SmallImageList.Images.Clear()
                ' Reverses the order: index 0 becomes CriticalError, 1 Warning and 2 Information,
                ' while notificationImages holds Information at 0 and CriticalError at 2.
                Me.Application.ErrorList.SmallImageList.Images.AddRange({notificationImages(2), notificationImages(1), notificationImages(0)})

            Catch ex As Exception
                NLog.LogManager.GetLogger("GfxSkin").Debug(ex.ToString)
            End Try
        End Sub

        ''' <summary>
        ''' Each Has check skips an appearance that was never created, so clearing does not first
        ''' create an empty appearance through the getter. After the reset the toolbar cannot be
        ''' customized and shows no grab handle.
        ''' </summary>
        Private Sub ResetToolBarSettings(ByVal bar As Infragistics.Win.UltraWinToolbars.UltraToolbar)
            If bar.Settings.HasAppearance Then bar.Settings.Appearance = Nothing
            If bar.Settings.HasToolAppearance Then bar.Settings.ToolAppearance = Nothing
            If bar.Settings.HasHotTrackAppearance Then bar.Settings.HotTrackAppearance = Nothing
            If bar.Settings.HasPressedAppearance Then bar.Settings.PressedAppearance = Nothing
            If bar.Settings.HasDockedAppearance Then bar.Settings.DockedAppearance = Nothing
            If bar.Settings.HasEditAppearance Then bar.Settings.EditAppearance = Nothing
            If bar.Settings.HasFloatingAppearance Then bar.Settings.FloatingAppearance = Nothing
            bar.Settings.AllowCustomize = DefaultableBoolean.False
            bar.Settings.GrabHandleStyle = GrabHandleStyle.None
        End Sub


        ''' <summary>
        ''' Keys are full type names of the code library model classes, so whatever reads NodeImages
        ''' must look them up by a node's type name. Values come from the application image cache
        ''' and may be Nothing.
        ''' </summary>
        Private Function GetCodeLibraryImages() As Dictionary(Of String, Bitmap)
            Return New Dictionary(Of String, Bitmap) From {{GetType(Model.CodeLibrary.CodeLibrary).FullName, GetApplicationImage("CodeLibrary")},
                                                            {GetType(Model.CodeLibrary.CodeLibraryFolder).FullName, GetApplicationImage("Folder")},
                                                            {GetType(Model.CodeLibrary.CodeLibrarySnippetLink).FullName, GetApplicationImage("CodeSnippet")},
                                                            {GetType(Model.CodeLibrary.CodeLibraryProjectLink).FullName, GetApplicationImage("Project")}}
        End Function


        ''' <summary>
        ''' Resets the appearances of the given pane settings.
        ''' </summary>
        Private Sub RestorePaneSettings(ByVal settings As Infragistics.Win.UltraWinDock.PaneSettings)
            ' The Has checks avoid creating an appearance object just to set it to Nothing; only
            ' appearances that already exist are cleared.
            If settings.HasActiveCaptionAppearance Then settings.ActiveCaptionAppearance = Nothing
            If settings.HasAppearance Then settings.Appearance = Nothing
            If settings.HasPaneAppearance Then settings.PaneAppearance = Nothing
            If settings.HasTabAppearance Then settings.TabAppearance = Nothing
            If settings.HasActiveTabAppearance Then settings.ActiveTabAppearance = Nothing

            If settings.HasSelectedTabAppearance Then settings.SelectedTabAppearance = Nothing

            If settings.HasHotTrackingCaptionAppearance Then settings.HotTrackingCaptionAppearance = Nothing
            If settings.HasActiveSlidingGroupAppearance Then settings.ActiveSlidingGroupAppearance = Nothing

            If settings.HasCaptionAppearance Then settings.CaptionAppearance = Nothing
            If settings.HasHorizontalCaptionGrabHandleAppearance Then settings.HorizontalCaptionGrabHandleAppearance = Nothing

            If settings.HasHotTrackingSlidingGroupAppearance Then settings.HotTrackingSlidingGroupAppearance = Nothing
            If settings.HasHotTrackingTabAppearance Then settings.HotTrackingTabAppearance = Nothing
            If settings.HasSelectedSlidingGroupAppearance Then settings.SelectedSlidingGroupAppearance = Nothing
            If settings.HasSlidingGroupAppearance Then settings.SlidingGroupAppearance = Nothing
            If settings.HasVerticalCaptionGrabHandleAppearance Then settings.VerticalCaptionGrabHandleAppearance = Nothing

        End Sub

        ''' <summary>
        ''' Gives every tool the main images named after its key plus Small or Large, then restyles
        ''' the quick access toolbar. A tool whose key has no matching resource keeps its current
        ''' image, because ChangeToolImage only assigns non-null bitmaps.
        ''' </summary>
        Private Sub SetToolImages()

            ' Uses the collection's enumerator directly; each tool in the collection is visited
            ' once.
            Dim enumerator As Infragistics.Win.UltraWinToolbars.ToolEnumerator = Me.Application.ToolBars.Tools.GetEnumerator
            While enumerator.MoveNext
                Dim tool As Infragistics.Win.UltraWinToolbars.ToolBase = enumerator.Current
                ' Popup menu tools additionally get the normal-object appearance on both sizes,
                ' before their images are replaced.
                If TypeOf tool Is Infragistics.Win.UltraWinToolbars.PopupMenuTool Then
                    Me.ActionToChangeNormalObjectAppearance.Execute(CType(tool, Infragistics.Win.UltraWinToolbars.PopupMenuTool).SharedProps.AppearancesLarge, New Object() {})
                    Me.ActionToChangeNormalObjectAppearance.Execute(CType(tool, Infragistics.Win.UltraWinToolbars.PopupMenuTool).SharedProps.AppearancesSmall, New Object() {})
                End If
                ' Worked example: a tool keyed Find looks up FindSmall and FindLarge in the main
                ' resources.
                Me.ChangeToolImage(tool, Me.GetMainImage(tool.Key & "Small"), Me.GetMainImage(tool.Key & "Large"))
            End While


            ' Quick access tools are handled per instance, through InstanceProps, not through
            ' shared properties.
            For Each quickTool As Infragistics.Win.UltraWinToolbars.ToolBase In Me.Application.ToolBars.Ribbon.QuickAccessToolbar.Tools
                Dim img As Bitmap = Me.GetMainImage(quickTool.Key & "Small")
                'Setting the image doesn't change the image (you have to put it directly into the property).
                quickTool.InstanceProps.AppearancesSmall.Appearance.Image = If(quickTool.Key.Contains("Debugging"), img, ImageTools.ConvertToWhiteColor(img))
                ' The white head manager styles each quick access tool, which sits on the dark
                ' header.
                Me.ActionToChangeWindowHeadAppearance.Execute(quickTool.InstanceProps.AppearancesSmall.Appearance, New Object() {})
            Next

        End Sub

        ''' <summary>
        ''' Assigns new small and large images and applies the normal and hot-tracking appearances,
        ''' lending one size to the other when only one new image exists. Old images are disposed
        ''' after assignment, only when a replacement was present.
        ''' </summary>
        Private Sub ChangeToolImage(ByVal tool As Infragistics.Win.UltraWinToolbars.ToolBase, ByVal imageSmall As Bitmap, ByVal imageLarge As Bitmap)
            ' These casts throw if the current image is not a Bitmap; the exception is not caught
            ' here and ends ExecuteActions.
            Dim _ImageSmall As Bitmap = CType(tool.SharedPropsInternal.AppearancesSmall.Appearance.Image, Bitmap)
            Dim _ImageLarge As Bitmap = CType(tool.SharedPropsInternal.AppearancesLarge.Appearance.Image, Bitmap)

            ' Worked case: a tool that already has a small image, where PasteLarge exists but
            ' PasteSmall does not, gets the large bitmap in both slots. A tool with no current
            ' small image and no new small image keeps Nothing there.
            If Not _ImageSmall Is Nothing AndAlso imageSmall Is Nothing Then imageSmall = imageLarge
            If Not _ImageLarge Is Nothing AndAlso imageLarge Is Nothing Then imageLarge = imageSmall

            ' Each size has its own Try, so a failure on the small appearance does not prevent the
            ' large one from being set.
            If Not imageSmall Is Nothing Then
                Try
                    tool.SharedPropsInternal.AppearancesSmall.Appearance.Image = imageSmall
                    Me.ActionToChangeNormalObjectAppearance.Execute(tool.SharedPropsInternal.AppearancesSmall.Appearance, New Object() {})
                    Me.ActionToChangeHotTrackingObjectAppearance.Execute(tool.SharedPropsInternal.AppearancesSmall.HotTrackAppearance, New Object() {})

                Catch ex As Exception
                    NLog.LogManager.GetLogger("GfxSkin").Debug(ex.ToString)
                End Try
            End If

            If Not imageLarge Is Nothing Then
                Try
                    tool.SharedPropsInternal.AppearancesLarge.Appearance.Image = imageLarge
                    Me.ActionToChangeNormalObjectAppearance.Execute(tool.SharedPropsInternal.AppearancesLarge.Appearance, New Object() {})
                    Me.ActionToChangeHotTrackingObjectAppearance.Execute(tool.SharedPropsInternal.AppearancesLarge.HotTrackAppearance, New Object() {})

                Catch ex As Exception
                    NLog.LogManager.GetLogger("GfxSkin").Debug(ex.ToString)
                End Try
            End If
            ' Old images are released through DisposeImage only when a replacement was found; with
            ' no new image, the current one stays in use and is not disposed.
            If Not _ImageSmall Is Nothing AndAlso Not imageSmall Is Nothing Then Braretix.Shared.Runtime.CustomizablePropertyManager.DisposeImage(_ImageSmall)
            If Not _ImageLarge Is Nothing AndAlso Not imageLarge Is Nothing Then Braretix.Shared.Runtime.CustomizablePropertyManager.DisposeImage(_ImageLarge)
        End Sub

        ''' <summary>
        ''' Maps a control pane's caption to a main image and assigns it to the tab; group panes
        ''' recurse into their children. The replaced images are appended to the caller's list, not
        ''' disposed here, so the caller decides when to release them.
        ''' </summary>
        Private Sub SetImageToPane(pane As DockablePaneBase, ByVal list As List(Of Bitmap))
            Select Case True
                Case TypeOf pane Is DockableControlPane
                    Dim _NewImage As Bitmap = Nothing
                    ' Read before any change so that the current tab image can be handed back
                    ' through the list.
                    Dim _BackUpImage As Bitmap = CType(pane.Settings.TabAppearance.Image, Bitmap)
                    ' Matching is on the pane's visible caption, exactly and case-sensitively, so
                    ' a pane whose caption differs keeps its image.
                    Select Case pane.Text
                        Case "Code Library"
                            _NewImage = GetMainImage("ViewCodeLibrarySmall")
                        Case "Project Explorer"
                            _NewImage = GetMainImage("ProjectExplorerSmall")
                        Case "Properties"
                            _NewImage = GetMainImage("PropertiesSmall")
                        Case "Error List"
                            _NewImage = GetMainImage("ErrorListSmall")
                        Case "Statistics"
                            _NewImage = GetMainImage("StatisticsSmall")
                        ' Both spellings map to the same image, mirroring the two backup keys
                        ' stored in SetRestoreImages.
                        Case "Resource Viewer", "Resources Viewer"
                            _NewImage = GetMainImage("ResourcesViewerSmall")
                        Case "Output"
                            _NewImage = GetMainImage("ViewOutputSmall")
                        Case "Search Results"
                            _NewImage = GetMainImage("FindSmall")
                        Case "Watch List"
                            _NewImage = GetMainImage("WatchListSmall")
                        Case "Task Viewer"
                            _NewImage = GetMainImage("TaskViewerSmall")
                        Case "Toolbox"
                            _NewImage = GetMainImage("ToolboxSmall")
                    End Select

                    ' With no mapped caption or no resource, nothing is assigned and the old image
                    ' is neither listed nor disposed.
                    If Not _NewImage Is Nothing Then
                        ' The old image is listed before the assignment, so it is collected for
                        ' disposal even if the assignment then fails and is logged.
                        If Not _BackUpImage Is Nothing Then list.Add(_BackUpImage)
                        Try
                            pane.Settings.TabAppearance.Image = _NewImage
                        Catch ex As Exception
                            NLog.LogManager.GetLogger("GfxSkin").Debug(ex.ToString)
                        End Try
                    End If

                ' Group panes have no image of their own here; every nested level is walked
                ' recursively.
                Case TypeOf pane Is DockableGroupPane
                    For Each _Child As DockablePaneBase In CType(pane, DockableGroupPane).Panes
                        Me.SetImageToPane(_Child, list)
                    Next

            End Select
        End Sub

        ''' <summary>
        ''' Sets the main images on the tabs of the docked panes.
        ''' </summary>
        Private Sub DockAreas()
            ' Collects the old tab images from every dock area and disposes them in one batch
            ' after all panes have new images.
            Dim backUps As List(Of Bitmap) = New List(Of Bitmap)
            For Each _Pane As DockAreaPane In Me.Application.DockManager.DockAreas
                For Each _Child As DockablePaneBase In _Pane.Panes
                    Me.SetImageToPane(_Child, backUps)
                Next
            Next
            ' Runs after the full traversal, so no bitmap is disposed while its pane still shows
            ' it.
            Braretix.Shared.Runtime.CustomizablePropertyManager.DisposeImages(backUps.ToArray)
        End Sub

        ''' <summary>
        ''' Replace the current images by the defaults ones.
        ''' </summary>
        ''' <remarks>Used for an undo action (Restore).</remarks>
        Private Sub RestoreImages(pane As DockablePaneBase, backupImages As Dictionary(Of String, Bitmap))
            ' Only panes whose caption is a key in backupImages change. The current image is
            ' disposed first unless it is a cached main image shared with tools, then the backup
            ' clone is assigned, and a failed assignment is ignored.
            Select Case True
                Case TypeOf pane Is DockableControlPane
                    ' Keys are pane captions, so only panes whose caption appears in the backup
                    ' dictionary are restored.
                    If backupImages.ContainsKey(pane.Text) Then
                        Dim _PrevImage As Bitmap = backupImages(pane.Text)
                        Dim _CurrrentImage As Bitmap = CType(pane.Settings.TabAppearance.Image, Bitmap)
                        ' ContainsValue compares Bitmap references, so only the exact cached
                        ' instance is spared, not a copy with the same pixels.
                        If Not _CurrrentImage Is Nothing AndAlso Not Me.m_MainImages.ContainsValue(_CurrrentImage) Then
                            Try
                                _CurrrentImage.Dispose()
                            Catch ex As Exception
                                NLog.LogManager.GetLogger("GfxSkin").Debug(ex.ToString)
                            End Try
                        End If
                        Try
                            ' Assigns the backup bitmap itself, not a copy, so the dictionary
                            ' entry and the pane share one instance afterwards.
                            pane.Settings.TabAppearance.Image = _PrevImage
                        Catch ex As Exception
                        End Try
                    End If
                Case TypeOf pane Is DockableGroupPane
                    For Each _Child As DockablePaneBase In CType(pane, DockableGroupPane).Panes
                        Me.RestoreImages(_Child, backupImages)
                    Next
            End Select
        End Sub

        ''' <summary>
        ''' Replace images from within 'DockGroup'a to the default ones.
        ''' </summary>
        ''' <remarks>Used for an undo action (Restore).</remarks>
        Private Sub RestoreDockAreas()
            ' The backup was stored with the dictionary type as the owner and DockControlImages as
            ' the key, matching SetRestoreImages. When the lookup returns Nothing, no tab images
            ' change.
            Dim backupImages As Dictionary(Of String, Bitmap) = CType(Braretix.Shared.Runtime.CustomizablePropertyManager.GetPropertyValue(GetType(Dictionary(Of String, Bitmap)), "DockControlImages"), Dictionary(Of String, Bitmap))
            If Not backupImages Is Nothing Then
                For Each _Pane As DockAreaPane In Me.Application.DockManager.DockAreas
                    For Each _Child As DockablePaneBase In _Pane.Panes
                        Me.RestoreImages(_Child, backupImages)
                    Next
                Next
            End If
        End Sub

        ''' <summary>
        ''' Clears appearances at three levels, the manager defaults, each control pane and each
        ''' dock area with its nested panes, and then resets the default group, pane and navigator
        ''' settings.
        ''' </summary>
        Private Sub RestoreWindowColors()
            Me.RestorePaneSettings(Me.Application.DockManager.DefaultPaneSettings)

            ' ControlPanes holds the control panes directly, so this pass covers them regardless
            ' of how they are nested.
            For Each group As DockableControlPane In Me.Application.DockManager.ControlPanes
                Me.RestorePaneSettings(group.Settings)
            Next


            ' Each dock area has its own settings and its own defaults for child panes; both are
            ' cleared before the children are walked.
            For Each group As DockAreaPane In Me.Application.DockManager.DockAreas
                Me.RestorePaneSettings(group.Settings)
                Me.RestorePaneSettings(group.DefaultPaneSettings)
                For Each pane As DockablePaneBase In group.Panes
                    Me.RestoreDockablePaneBase(pane)
                Next
            Next

            ' Resets come after the per-pane clearing, so the defaults end up reset even if a
            ' pane-level call left something set.
            Me.Application.DockManager.DefaultGroupSettings.Reset()
            Me.Application.DockManager.DefaultPaneSettings.Reset()
            Me.Application.DockManager.NavigatorSettings.Reset()


        End Sub


        ''' <summary>
        ''' Clears settings on control panes and recurses into group panes to any depth. Group
        ''' panes' own settings are not cleared here.
        ''' </summary>
        Private Sub RestoreDockablePaneBase(ByVal pane As DockablePaneBase)
            Select Case True
                Case TypeOf pane Is DockableControlPane
                    Me.RestorePaneSettings(pane.Settings)

                Case TypeOf pane Is DockableGroupPane
                    For Each subPane As DockablePaneBase In CType(pane, DockableGroupPane).Panes
                        Me.RestoreDockablePaneBase(subPane)
                    Next
            End Select
        End Sub

        ''' <summary>
        ''' Replaces a ribbon group's collapsed image only when its key is mapped below and the
        ''' group already has a collapsed image. The previous image is disposed right after
        ''' assignment.
        ''' </summary>
        Private Sub SetRibbonGroupImages()
            For Each ribbonTab As Infragistics.Win.UltraWinToolbars.RibbonTab In Me.Application.ToolBars.Ribbon.NonInheritedRibbonTabs
                For Each tabGroup As Infragistics.Win.UltraWinToolbars.RibbonGroup In ribbonTab.Groups
                    Dim groupImage As Bitmap = Nothing
                    Select Case tabGroup.Key
                        Case "Clipboard"
                            groupImage = GetMainImage("ClipboardLarge")

                        Case "Editing"
                            groupImage = GetMainImage("FindLarge")

                        Case "Project"
                            groupImage = GetMainImage("ProjectLarge")

                        Case "Debugging"
                            groupImage = GetMainImage("DebuggingLarge")

                        Case "Alignment"
                            groupImage = GetMainImage("AlignmentLarge")

                        Case "Distribution"
                            groupImage = GetMainImage("DistributionLarge")

                        Case "Size"
                            groupImage = GetMainImage("SizeLarge")

                        Case "Zoom"
                            groupImage = GetMainImage("ZoomLarge")

                        Case "ShowHide"
                            groupImage = GetMainImage("ShowHideLarge")

                        Case "Panes"
                            ' Uses the main resource named Windows, with no Small or Large suffix.
                            groupImage = GetMainImage("Windows")

                        Case "Tools"
                            groupImage = GetMainImage("ToolboxLarge")

                        Case "CurrentPlatformTools"
                            groupImage = GetMainImage("PlatformToolsLarge")

                    End Select


                    ' The cast throws if the collapsed image is not a Bitmap; that exception is
                    ' outside the Try below and ends ExecuteActions.
                    Dim backUp As Bitmap = CType(tabGroup.Settings.CollapsedAppearance.Image, Bitmap)
                    ' A group with no current collapsed image is left without one even when a
                    ' mapped image exists.
                    If Not groupImage Is Nothing AndAlso Not backUp Is Nothing Then
                        Try
                            tabGroup.Settings.CollapsedAppearance.Image = groupImage
                            ' Disposed only after the new image is assigned, so the group never
                            ' shows a disposed bitmap.
                            Braretix.Shared.Runtime.CustomizablePropertyManager.DisposeImage(backUp)
                        Catch ex As Exception
                            NLog.LogManager.GetLogger("GfxSkin").Debug(ex.ToString)
                        End Try
                    End If
                Next
            Next
        End Sub

        ''' <summary>
        ''' Registers network explorer settings. The Change flags are set to True next to the values
        ''' they pair with: the tree node images, row selection options, hot-track node colors and
        ''' selected node colors.
        ''' </summary>
        Private Sub SetNetworkExplorerImages()
            ' A flag for NetworkExplorer that is registered together with the five node images
            ' that follow.
            Braretix.Shared.Runtime.CustomizablePropertyManager.AddPropertyValue(GetType(UI.Utils.NetworkExplorer), "ChangeTreeNodeImages", True)
            Braretix.Shared.Runtime.CustomizablePropertyManager.AddPropertyValue(GetType(UI.Utils.NetworkExplorer), "Network", Me.GetMainImage("NetworkSmall"))
            Braretix.Shared.Runtime.CustomizablePropertyManager.AddPropertyValue(GetType(UI.Utils.NetworkExplorer), "DeviceFolder", Me.GetMainImage("FolderSmall"))
            Braretix.Shared.Runtime.CustomizablePropertyManager.AddPropertyValue(GetType(UI.Utils.NetworkExplorer), "DeviceOnline", Me.GetMainImage("DeviceOnline"))
            Braretix.Shared.Runtime.CustomizablePropertyManager.AddPropertyValue(GetType(UI.Utils.NetworkExplorer), "DeviceNotCommissionned", Me.GetMainImage("DeviceNotCommissionned"))
            Braretix.Shared.Runtime.CustomizablePropertyManager.AddPropertyValue(GetType(UI.Utils.NetworkExplorer), "DeviceOffline", Me.GetMainImage("DeviceOffline"))
            Braretix.Shared.Runtime.CustomizablePropertyManager.AddPropertyValue(GetType(UI.Utils.NetworkExplorer), "ChangeShowRowSelect", True)
            Braretix.Shared.Runtime.CustomizablePropertyManager.AddPropertyValue(GetType(UI.Utils.NetworkExplorer), "FullRowSelect", True)
            Braretix.Shared.Runtime.CustomizablePropertyManager.AddPropertyValue(GetType(UI.Utils.NetworkExplorer), "ShowLines", False)
            Braretix.Shared.Runtime.CustomizablePropertyManager.AddPropertyValue(GetType(UI.Utils.NetworkExplorer), "ShowRootLines", False)
            Braretix.Shared.Runtime.CustomizablePropertyManager.AddPropertyValue(GetType(UI.Utils.NetworkExplorer), "ChangeHotTrackingNodeAppearance", True)
            Braretix.Shared.Runtime.CustomizablePropertyManager.AddPropertyValue(GetType(UI.Utils.NetworkExplorer), "HotTrackNodeForeColor", Color.Black)
            ' Uses HotTrackColor, the same blue as the hot-tracking manager.
            Braretix.Shared.Runtime.CustomizablePropertyManager.AddPropertyValue(GetType(UI.Utils.NetworkExplorer), "HotTrackNodeBackColor", Me.HotTrackColor)
            Braretix.Shared.Runtime.CustomizablePropertyManager.AddPropertyValue(GetType(UI.Utils.NetworkExplorer), "HotTrackNodeBackGradientStyle", GradientStyle.None)
            Braretix.Shared.Runtime.CustomizablePropertyManager.AddPropertyValue(GetType(UI.Utils.NetworkExplorer), "ChangeSelectedNodeAppearance", True)
            Braretix.Shared.Runtime.CustomizablePropertyManager.AddPropertyValue(GetType(UI.Utils.NetworkExplorer), "SelectedNodeForeColor", Color.Black)
            Braretix.Shared.Runtime.CustomizablePropertyManager.AddPropertyValue(GetType(UI.Utils.NetworkExplorer), "SelectedNodeBackColor", Me.SelectedColor)
            Braretix.Shared.Runtime.CustomizablePropertyManager.AddPropertyValue(GetType(UI.Utils.NetworkExplorer), "SelectedNodeBackGradientStyle", GradientStyle.None)
        End Sub

        ''' <summary>
        ''' Registers images for the common platform controls, resource viewers, formats and the
        ''' listed platform families, all through the application image cache, so identical names
        ''' share one bitmap instance.
        ''' </summary>
        Private Sub SetUIPlatformImages()
            ' The returned dictionary is not kept; the call's effect is to load and cache those
            ' application and block images.
            Me.GetUIPlatformImages()
            'Common
            Braretix.Shared.Runtime.CustomizablePropertyManager.AddPropertyValue(GetType(Braretix.Gpl.UI.UIPlatforms.Common.Configuration.ObjectTree.DisplayableResource), "Format", Me.GetApplicationImage("Format"))
            Braretix.Shared.Runtime.CustomizablePropertyManager.AddPropertyValue(GetType(Braretix.Gpl.UI.UIPlatforms.Common.Configuration.ObjectTree.DisplayableResource), "Delete", Me.GetApplicationImage("Delete"))

            Braretix.Shared.Runtime.CustomizablePropertyManager.AddPropertyValue(GetType(Braretix.Gpl.UI.UIPlatforms.Common.Configuration.ObjectTree.DisplayableResourceGroup), "Plus", Me.GetApplicationImage("Plus"))
            Braretix.Shared.Runtime.CustomizablePropertyManager.AddPropertyValue(GetType(Braretix.Gpl.UI.UIPlatforms.Common.Configuration.ObjectTree.DisplayableResourceGroup), "AddToList", Me.GetApplicationImage("AddToList"))

            Braretix.Shared.Runtime.CustomizablePropertyManager.AddPropertyValue(GetType(Braretix.Gpl.UI.UIPlatforms.Common.Configuration.ObjectTree.DisplayableResourceManager), "ResourcesViewer", Me.GetApplicationImage("ResourcesViewer"))
            Braretix.Shared.Runtime.CustomizablePropertyManager.AddPropertyValue(GetType(Braretix.Gpl.UI.UIPlatforms.Common.Configuration.ObjectTree.DisplayableResourceManager), "Format", Me.GetApplicationImage("Format"))
            Braretix.Shared.Runtime.CustomizablePropertyManager.AddPropertyValue(GetType(Braretix.Gpl.UI.UIPlatforms.Common.Configuration.ObjectTree.DisplayableResourceManager), "Delete", Me.GetApplicationImage("Delete"))

            Braretix.Shared.Runtime.CustomizablePropertyManager.AddPropertyValue(GetType(Braretix.Gpl.UI.UIPlatforms.Common.ResourceConfigurator), "AutoIncrementNumber", Me.GetApplicationImage("AutoIncrementNumber"))
            Braretix.Shared.Runtime.CustomizablePropertyManager.AddPropertyValue(GetType(Braretix.Gpl.UI.UIPlatforms.Common.ResourceConfigurator), "Folder", Me.GetApplicationImage("Folder"))
            Braretix.Shared.Runtime.CustomizablePropertyManager.AddPropertyValue(GetType(Braretix.Gpl.UI.UIPlatforms.Common.ResourceConfigurator), "Rename", Me.GetApplicationImage("Rename"))
            Braretix.Shared.Runtime.CustomizablePropertyManager.AddPropertyValue(GetType(Braretix.Gpl.UI.UIPlatforms.Common.ResourceConfigurator), "Delete", Me.GetApplicationImage("Delete"))

            Braretix.Shared.Runtime.CustomizablePropertyManager.AddPropertyValue(GetType(Braretix.Gpl.UI.UIPlatforms.Common.ScheduleConflictResolver), "Equerre", Me.GetApplicationImage("Equerre"))
            ' The same cached Equerre bitmap is stored under two keys for
            ' ScheduleConflictResolver.
            Braretix.Shared.Runtime.CustomizablePropertyManager.AddPropertyValue(GetType(Braretix.Gpl.UI.UIPlatforms.Common.ScheduleConflictResolver), "Image", Me.GetApplicationImage("Equerre"))

            'Resources Viewer
            Braretix.Shared.Runtime.CustomizablePropertyManager.AddPropertyValue(GetType(Braretix.Gpl.UI.UIPlatforms.ResourceViewers.ResourceViewGrid), "Find", Me.GetApplicationImage("Find"))
            Braretix.Shared.Runtime.CustomizablePropertyManager.AddPropertyValue(GetType(Braretix.Gpl.UI.UIPlatforms.ResourceViewers.ResourceViewGrid), "AddFavorite", Me.GetApplicationImage("Favorite"))

            Braretix.Shared.Runtime.CustomizablePropertyManager.AddPropertyValue(GetType(Braretix.Gpl.UI.UIPlatforms.ResourceViewers.FavoritesViewer), "Rename", Me.GetApplicationImage("Rename"))
            Braretix.Shared.Runtime.CustomizablePropertyManager.AddPropertyValue(GetType(Braretix.Gpl.UI.UIPlatforms.ResourceViewers.FavoritesViewer), "Delete", Me.GetApplicationImage("Delete"))

            'UIPlatforms
            Braretix.Shared.Runtime.CustomizablePropertyManager.AddPropertyValue(GetType(Braretix.Gpl.UI.UIPlatforms.PortsConfiguration), "Images", True)
            ' Registers an enumeration value of the toolbar style, not an image, under
            ' PortsConfiguration.
            Braretix.Shared.Runtime.CustomizablePropertyManager.AddPropertyValue(GetType(Braretix.Gpl.UI.UIPlatforms.PortsConfiguration), "ToolbarStyle", Infragistics.Win.UltraWinToolbars.ToolbarStyle.OfficeXP)
            Braretix.Shared.Runtime.CustomizablePropertyManager.AddPropertyValue(GetType(Braretix.Gpl.UI.UIPlatforms.PortsConfiguration), "AddToFavoriteFormats", Me.GetApplicationImage("AddFavorite"))
            Braretix.Shared.Runtime.CustomizablePropertyManager.AddPropertyValue(GetType(Braretix.Gpl.UI.UIPlatforms.PortsConfiguration), "ManageFavoriteFormats", Me.GetApplicationImage("Favorite"))

            Braretix.Shared.Runtime.CustomizablePropertyManager.AddPropertyValue(GetType(Braretix.Gpl.UI.UIPlatforms.EnumerationSelector), "Folder", Me.GetApplicationImage("Folder"))

            Braretix.Shared.Runtime.CustomizablePropertyManager.AddPropertyValue(GetType(Braretix.Gpl.UI.UIPlatforms.Formats.FavoriteFormatManager), "Format", Me.GetApplicationImage("Format"))
            Braretix.Shared.Runtime.CustomizablePropertyManager.AddPropertyValue(GetType(Braretix.Gpl.UI.UIPlatforms.Formats.FavoriteFormatManager), "RemoveFromFavorites", Me.GetApplicationImage("Delete"))

            Braretix.Shared.Runtime.CustomizablePropertyManager.AddPropertyValue(GetType(Braretix.Gpl.UI.UIPlatforms.Formats.FormatCreator), "Images", True)
            Braretix.Shared.Runtime.CustomizablePropertyManager.AddPropertyValue(GetType(Braretix.Gpl.UI.UIPlatforms.Formats.FormatCreator), "Recent", Me.GetApplicationImage("Recent"))
            Braretix.Shared.Runtime.CustomizablePropertyManager.AddPropertyValue(GetType(Braretix.Gpl.UI.UIPlatforms.Formats.FormatCreator), "ClearRecentFormats", Me.GetApplicationImage("Delete"))
            Braretix.Shared.Runtime.CustomizablePropertyManager.AddPropertyValue(GetType(Braretix.Gpl.UI.UIPlatforms.Formats.FormatCreator), "ManageFavoriteFormats", Me.GetApplicationImage("Favorite"))
            Braretix.Shared.Runtime.CustomizablePropertyManager.AddPropertyValue(GetType(Braretix.Gpl.UI.UIPlatforms.Formats.FormatCreator), "AddToFavoriteFormats", Me.GetApplicationImage("AddFavorite"))

            'ShortStack
            Braretix.Shared.Runtime.CustomizablePropertyManager.AddPropertyValue(GetType(Braretix.Gpl.UI.UIPlatforms.ShortStack.ShortStackResourceConfigurationManager), "LearnLightSunblindModules", Me.GetApplicationImage("LearnLightSunblindModules"))

            Braretix.Shared.Runtime.CustomizablePropertyManager.AddPropertyValue(GetType(Braretix.Gpl.UI.UIPlatforms.ShortStack.SmartVueLonworksObjectPropertyEditor), "LinkTo", Me.GetApplicationImage("LinkTo"))
            Braretix.Shared.Runtime.CustomizablePropertyManager.AddPropertyValue(GetType(Braretix.Gpl.UI.UIPlatforms.ShortStack.SmartVueLonworksObjectPropertyEditor), "BreakLink", Me.GetApplicationImage("BreakLink"))
            Braretix.Shared.Runtime.CustomizablePropertyManager.AddPropertyValue(GetType(Braretix.Gpl.UI.UIPlatforms.ShortStack.SmartVueLonworksObjectPropertyEditor), "Folder", Me.GetApplicationImage("Folder"))

            Braretix.Shared.Runtime.CustomizablePropertyManager.AddPropertyValue(GetType(Braretix.Gpl.UI.UIPlatforms.ShortStack.ShortStackUnitPropertyEditor), "Folder", Me.GetApplicationImage("Folder"))
            Braretix.Shared.Runtime.CustomizablePropertyManager.AddPropertyValue(GetType(Braretix.Gpl.UI.UIPlatforms.ShortStack.ShortStackWirelessSensorPropertyEditor), "Folder", Me.GetApplicationImage("Folder"))

            Braretix.Shared.Runtime.CustomizablePropertyManager.AddPropertyValue(GetType(Braretix.Gpl.UI.UIPlatforms.ShortStack.GridViewFloatingOutputResourceEditor), "Delete", Me.GetApplicationImage("Delete"))
            Braretix.Shared.Runtime.CustomizablePropertyManager.AddPropertyValue(GetType(Braretix.Gpl.UI.UIPlatforms.ShortStack.GridViewWirelessModuleResourceEditor), "Delete", Me.GetApplicationImage("Delete"))

            'BACnet
            Braretix.Shared.Runtime.CustomizablePropertyManager.AddPropertyValue(GetType(Braretix.Gpl.UI.UIPlatforms.Bacnet.BacnetResourceConfigurationManager), "LearnLightSunblindModules", Me.GetApplicationImage("LearnLightSunblindModules"))

            Braretix.Shared.Runtime.CustomizablePropertyManager.AddPropertyValue(GetType(Braretix.Gpl.UI.UIPlatforms.Bacnet.BacnetWirelessSensorPropertyEditor), "Folder", Me.GetApplicationImage("Folder"))
            Braretix.Shared.Runtime.CustomizablePropertyManager.AddPropertyValue(GetType(Braretix.Gpl.UI.UIPlatforms.Bacnet.BacnetUnitPropertyEditor), "Folder", Me.GetApplicationImage("Folder"))

            Braretix.Shared.Runtime.CustomizablePropertyManager.AddPropertyValue(GetType(Braretix.Gpl.UI.UIPlatforms.Bacnet.DestinationConfiguration), "Rename", Me.GetApplicationImage("Rename"))

            Braretix.Shared.Runtime.CustomizablePropertyManager.AddPropertyValue(GetType(Braretix.Gpl.UI.UIPlatforms.Bacnet.NotificationClassConfiguration), "Rename", Me.GetApplicationImage("Rename"))
            Braretix.Shared.Runtime.CustomizablePropertyManager.AddPropertyValue(GetType(Braretix.Gpl.UI.UIPlatforms.Bacnet.NotificationClassConfiguration), "Delete", Me.GetApplicationImage("Delete"))
            Braretix.Shared.Runtime.CustomizablePropertyManager.AddPropertyValue(GetType(Braretix.Gpl.UI.UIPlatforms.Bacnet.NotificationClassConfiguration), "Edit", Me.GetApplicationImage("AddMultiple"))

            Braretix.Shared.Runtime.CustomizablePropertyManager.AddPropertyValue(GetType(Braretix.Gpl.UI.UIPlatforms.Bacnet.GridViewFloatingOutputResourceEditor), "Delete", Me.GetApplicationImage("Delete"))
            Braretix.Shared.Runtime.CustomizablePropertyManager.AddPropertyValue(GetType(Braretix.Gpl.UI.UIPlatforms.Bacnet.GridViewWirelessModuleResourceEditor), "Delete", Me.GetApplicationImage("Delete"))

            Braretix.Shared.Runtime.CustomizablePropertyManager.AddPropertyValue(GetType(Braretix.Gpl.UI.UIPlatforms.Bacnet.TimeSyncServiceConfiguration), "Images", True)
            Braretix.Shared.Runtime.CustomizablePropertyManager.AddPropertyValue(GetType(Braretix.Gpl.UI.UIPlatforms.Bacnet.TimeSyncServiceConfiguration), "TimeSyncRecipients", Me.GetApplicationImage("TimeSyncRecipients"))
            Braretix.Shared.Runtime.CustomizablePropertyManager.AddPropertyValue(GetType(Braretix.Gpl.UI.UIPlatforms.Bacnet.TimeSyncServiceConfiguration), "UtcTimeSyncRecipients", Me.GetApplicationImage("UtcTimeSyncRecipients"))
            Braretix.Shared.Runtime.CustomizablePropertyManager.AddPropertyValue(GetType(Braretix.Gpl.UI.UIPlatforms.Bacnet.TimeSyncServiceConfiguration), "Add", Me.GetApplicationImage("AddTime"))
            Braretix.Shared.Runtime.CustomizablePropertyManager.AddPropertyValue(GetType(Braretix.Gpl.UI.UIPlatforms.Bacnet.TimeSyncServiceConfiguration), "Rename", Me.GetApplicationImage("Rename"))
            Braretix.Shared.Runtime.CustomizablePropertyManager.AddPropertyValue(GetType(Braretix.Gpl.UI.UIPlatforms.Bacnet.TimeSyncServiceConfiguration), "Delete", Me.GetApplicationImage("Delete"))

            'NeuronChip
            Braretix.Shared.Runtime.CustomizablePropertyManager.AddPropertyValue(GetType(Braretix.Gpl.UI.UIPlatforms.NeuronChip.FloatingOutputList), "Delete", Me.GetApplicationImage("Delete"))
            Braretix.Shared.Runtime.CustomizablePropertyManager.AddPropertyValue(GetType(Braretix.Gpl.UI.UIPlatforms.NeuronChip.WirelessModuleList), "Delete", Me.GetApplicationImage("Delete"))

            Braretix.Shared.Runtime.CustomizablePropertyManager.AddPropertyValue(GetType(Braretix.Gpl.UI.UIPlatforms.NeuronChip.SmartSensorModuleConfiguration), "HvacMode", Me.GetApplicationImage("HvacMode"))

            ' The array order is LedRed then LedGreen.
            Braretix.Shared.Runtime.CustomizablePropertyManager.AddPropertyValue(GetType(Braretix.Gpl.UI.UIPlatforms.NeuronChip.VavFlowSensorConfiguration), "Images", New Bitmap() {Me.GetApplicationImage("LedRed"), Me.GetApplicationImage("LedGreen")})
        End Sub
        ''' <summary>
        ''' Registers fonts, icons and images for the document views; icons are built at 16 by 16
        ''' from main images.
        ''' </summary>
        Private Sub SeDocumentViewImages()
            ' Calibri at 12 points; the last argument is a GDI character set of 0.
            Braretix.Shared.Runtime.CustomizablePropertyManager.AddPropertyValue(GetType(Braretix.Gpl.UI.Documents.Views.DrawingForm), "EditorFont", New Font("Calibri", 12.0!, FontStyle.Regular, GraphicsUnit.Point, CType(0, Byte)))
            ' A new Icon is built on each call; the bitmap it comes from is the cached main image.
            Braretix.Shared.Runtime.CustomizablePropertyManager.AddPropertyValue(GetType(Braretix.Gpl.UI.Documents.Views.DrawingForm), "Icon", Braretix.Shared.Tools.ImageTools.CreateIconFromImage(Me.GetMainImage("DrawingDocumentSmall"), New Size(16, 16)))
            Braretix.Shared.Runtime.CustomizablePropertyManager.AddPropertyValue(GetType(Braretix.Gpl.UI.Documents.Views.DrawingForm), "Image", Me.GetMainImage("DrawingDocumentSmall"))

            Braretix.Shared.Runtime.CustomizablePropertyManager.AddPropertyValue(GetType(Braretix.Gpl.UI.Documents.Views.TextDocumentView), "Icon", Braretix.Shared.Tools.ImageTools.CreateIconFromImage(Me.GetMainImage("TextDocumentSmall"), New Size(16, 16)))
            Braretix.Shared.Runtime.CustomizablePropertyManager.AddPropertyValue(GetType(Braretix.Gpl.UI.Documents.Views.TextDocumentView), "Image", Me.GetMainImage("TextDocumentSmall"))
            Braretix.Shared.Runtime.CustomizablePropertyManager.AddPropertyValue(GetType(Braretix.Gpl.UI.Documents.Views.TextDocumentView), "BackColor", Me.MainFormBackColor)

            ' The key is a full type name string under the IDocumentView owner type, unlike the
            ' short keys used elsewhere.
            Braretix.Shared.Runtime.CustomizablePropertyManager.AddPropertyValue(GetType(Braretix.Gpl.UI.Documents.Views.IDocumentView), "Braretix.Gpl.Layout.Default.Views.DefaultLayoutDocumentViewIcon", Braretix.Shared.Tools.ImageTools.CreateIconFromImage(Me.GetApplicationImage("LayoutDocument"), New Size(16, 16)))

        End Sub
        ''' <summary>
        ''' Registers images and settings for the project explorer, code library, symbolic search,
        ''' server connection, page setup, toolbox and scheduler, and, depending on two flags, the
        ''' block image colors.
        ''' </summary>
        Private Sub SetApplicationRunTimeImages()
            ' Lock comes from the main resources, while most other images in this method come from
            ' the application resources.
            Braretix.Shared.Runtime.CustomizablePropertyManager.AddPropertyValue(GetType(UI.GplApplication), "LockImage", Me.GetMainImage("Lock"))

            'Project explorer
            Braretix.Shared.Runtime.CustomizablePropertyManager.AddPropertyValue(GetType(Braretix.Gpl.UI.Panes.ProjectExplorer), "Project", Me.GetApplicationImage("Project"))
            Braretix.Shared.Runtime.CustomizablePropertyManager.AddPropertyValue(GetType(Braretix.Gpl.UI.Panes.ProjectExplorer), "DrawingDocument", Me.GetApplicationImage("DrawingDocument"))
            Braretix.Shared.Runtime.CustomizablePropertyManager.AddPropertyValue(GetType(Braretix.Gpl.UI.Panes.ProjectExplorer), "TextDocument", Me.GetApplicationImage("TextDocument"))
            Braretix.Shared.Runtime.CustomizablePropertyManager.AddPropertyValue(GetType(Braretix.Gpl.UI.Panes.ProjectExplorer), "LayoutDocument", Me.GetApplicationImage("LayoutDocument"))
            Braretix.Shared.Runtime.CustomizablePropertyManager.AddPropertyValue(GetType(Braretix.Gpl.UI.Panes.ProjectExplorer), "RepaintImage", True)

            'Code Library
            Braretix.Shared.Runtime.CustomizablePropertyManager.AddPropertyValue(GetType(Braretix.Gpl.UI.Panes.CodeLibrary.CodeLibraryManager), "Images", True)
            Braretix.Shared.Runtime.CustomizablePropertyManager.AddPropertyValue(GetType(Braretix.Gpl.UI.Panes.CodeLibrary.CodeLibraryManager), "AddFolder", Me.GetApplicationImage("NewFolder"))
            Braretix.Shared.Runtime.CustomizablePropertyManager.AddPropertyValue(GetType(Braretix.Gpl.UI.Panes.CodeLibrary.CodeLibraryManager), "AddCodeSnippetFromFile", Me.GetApplicationImage("CodeSnippet"))
            Braretix.Shared.Runtime.CustomizablePropertyManager.AddPropertyValue(GetType(Braretix.Gpl.UI.Panes.CodeLibrary.CodeLibraryManager), "AddProjectFromFile", Me.GetApplicationImage("Project"))
            Braretix.Shared.Runtime.CustomizablePropertyManager.AddPropertyValue(GetType(Braretix.Gpl.UI.Panes.CodeLibrary.CodeLibraryManager), "Delete", Me.GetApplicationImage("Delete"))
            Braretix.Shared.Runtime.CustomizablePropertyManager.AddPropertyValue(GetType(Braretix.Gpl.UI.Panes.CodeLibrary.CodeLibraryManager), "Rename", Me.GetApplicationImage("Rename"))
            Braretix.Shared.Runtime.CustomizablePropertyManager.AddPropertyValue(GetType(Braretix.Gpl.UI.Panes.CodeLibrary.CodeLibraryManager), "Project", Me.GetApplicationImage("Project"))
            Braretix.Shared.Runtime.CustomizablePropertyManager.AddPropertyValue(GetType(Braretix.Gpl.UI.Panes.CodeLibrary.CodeLibraryManager), "Project32", Me.GetApplicationImage("Project32"))
            Braretix.Shared.Runtime.CustomizablePropertyManager.AddPropertyValue(GetType(Braretix.Gpl.UI.Panes.CodeLibrary.CodeLibraryManager), "CodeSnippet", Me.GetApplicationImage("CodeSnippet"))
            Braretix.Shared.Runtime.CustomizablePropertyManager.AddPropertyValue(GetType(Braretix.Gpl.UI.Panes.CodeLibrary.CodeLibraryManager), "Folder", Me.GetApplicationImage("Folder"))
            Braretix.Shared.Runtime.CustomizablePropertyManager.AddPropertyValue(GetType(Braretix.Gpl.UI.Panes.CodeLibrary.CodeLibraryManager), "CodeLibrary", Me.GetApplicationImage("CodeLibrary"))
            Braretix.Shared.Runtime.CustomizablePropertyManager.AddPropertyValue(GetType(Braretix.Gpl.UI.Panes.CodeLibrary.CodeLibraryManager), "DeleteGray", Me.GetApplicationImage("DeleteGray"))

            Braretix.Shared.Runtime.CustomizablePropertyManager.AddPropertyValue(GetType(Braretix.Gpl.UI.Panes.CodeLibrary.CodeLibraryNodeSelection), "Folder", Me.GetApplicationImage("Folder"))
            Braretix.Shared.Runtime.CustomizablePropertyManager.AddPropertyValue(GetType(Braretix.Gpl.UI.Panes.CodeLibrary.CodeLibraryNodeSelection), "CodeLibrary", Me.GetApplicationImage("CodeLibrary"))

            'Symbolic Searcher
            Braretix.Shared.Runtime.CustomizablePropertyManager.AddPropertyValue(GetType(Braretix.Gpl.UI.Panes.SymbolicSearch), "Find", Me.GetApplicationImage("Find"))
            Braretix.Shared.Runtime.CustomizablePropertyManager.AddPropertyValue(GetType(Braretix.Gpl.UI.Panes.SymbolicSearch), "ExportedInputPort", Me.GetApplicationImage("ExportedInputPort"))
            Braretix.Shared.Runtime.CustomizablePropertyManager.AddPropertyValue(GetType(Braretix.Gpl.UI.Panes.SymbolicSearch), "ExportedOutputPort", Me.GetApplicationImage("ExportedOutputPort"))
            Braretix.Shared.Runtime.CustomizablePropertyManager.AddPropertyValue(GetType(Braretix.Gpl.UI.Panes.SymbolicSearch), "Find", Me.GetApplicationImage("Find"))

            'ChoiceServer component (Plugin.Runtime)
            Braretix.Shared.Runtime.CustomizablePropertyManager.AddPropertyValue(GetType(Braretix.Plugin.ServerConnection), "Image", GetMainImage("Key"))
            ' White is registered as the server connection's back color next to its Key image.
            Braretix.Shared.Runtime.CustomizablePropertyManager.AddPropertyValue(GetType(Braretix.Plugin.ServerConnection), "BackColor", Color.White)

            'Page Setup
            Braretix.Shared.Runtime.CustomizablePropertyManager.AddPropertyValue(GetType(Braretix.Gpl.UI.Printing.PageSetupDialog), "Landscape", Me.GetApplicationImage("Landscape"))
            Braretix.Shared.Runtime.CustomizablePropertyManager.AddPropertyValue(GetType(Braretix.Gpl.UI.Printing.PageSetupDialog), "Portrait", Me.GetApplicationImage("Portrait"))

            'Toolbox
            Braretix.Shared.Runtime.CustomizablePropertyManager.AddPropertyValue(GetType(Braretix.Gpl.UI.Panes.ToolboxManager), "Info", Me.GetApplicationImage("Information"))
            Braretix.Shared.Runtime.CustomizablePropertyManager.AddPropertyValue(GetType(Braretix.Gpl.UI.Panes.ToolboxManager), "DeleteGray", Me.GetApplicationImage("DeleteGray"))
            Braretix.Shared.Runtime.CustomizablePropertyManager.AddPropertyValue(GetType(Braretix.Gpl.UI.Panes.ToolboxManager), "ExportedInputPort", Me.GetApplicationImage("ExportedInputPort"))
            Braretix.Shared.Runtime.CustomizablePropertyManager.AddPropertyValue(GetType(Braretix.Gpl.UI.Panes.ToolboxManager), "ExportedOutputPort", Me.GetApplicationImage("ExportedOutputPort"))
            Braretix.Shared.Runtime.CustomizablePropertyManager.AddPropertyValue(GetType(Braretix.Gpl.UI.Panes.ToolboxManager), "ShowExpansionIndicator", Infragistics.Win.DefaultableBoolean.False)
            Braretix.Shared.Runtime.CustomizablePropertyManager.AddPropertyValue(GetType(Braretix.Gpl.UI.Panes.ToolboxManager), "HeaderButtonStyle", Infragistics.Win.UIElementButtonStyle.FlatBorderless)

            Braretix.Shared.Runtime.CustomizablePropertyManager.AddPropertyValue(GetType(Braretix.Gpl.Model.Toolboxes.Toolbox), "RepaintImage", True)

            ' The only block image registered here; it comes from GetBlockImage, so it is cached
            ' but not passed to RegisterImage.
            Braretix.Shared.Runtime.CustomizablePropertyManager.AddPropertyValue(GetType(Braretix.Gpl.Model.Shapes.Shape), "DefaultShape", Me.GetBlockImage("DefaultShape"))

            'Scheduler
            Braretix.Shared.Runtime.CustomizablePropertyManager.AddPropertyValue(GetType(Scheduler.UI.Items.DCAppointment), "AppointmentError", True)
            ' Three-argument FromArgb, so alpha is 255.
            Braretix.Shared.Runtime.CustomizablePropertyManager.AddPropertyValue(GetType(Braretix.Scheduler.Tool.Color), "AppointmentColor", Color.FromArgb(205, 230, 247))
            Braretix.Shared.Runtime.CustomizablePropertyManager.AddPropertyValue(GetType(Braretix.Scheduler.Tool.Color), "AppointmentErrorColor", Color.Pink)
            Braretix.Shared.Runtime.CustomizablePropertyManager.AddPropertyValue(GetType(Braretix.Scheduler.Tool.Color), "SpliterColor", Color.White)
            Braretix.Shared.Runtime.CustomizablePropertyManager.AddPropertyValue(GetType(Braretix.Scheduler.Tool.Color), "SplitContainerBackColor", Color.White)
            Braretix.Shared.Runtime.CustomizablePropertyManager.AddPropertyValue(GetType(Braretix.Scheduler.Tool.Color), "BackColor", Color.White)
            Braretix.Shared.Runtime.CustomizablePropertyManager.AddPropertyValue(GetType(Braretix.Scheduler.Tool.Color), "NonWorkingTimeSlotBackColor", Color.FromArgb(240, 240, 240))
            Braretix.Shared.Runtime.CustomizablePropertyManager.AddPropertyValue(GetType(Braretix.Scheduler.Tool.Color), "BorderColor", Color.LightGray)

            'GplModel
            If Me.ChangeBlockImageColorInMenu Then
                ' Registered only when ChangeBlockImageColorInMenu is True. GetConvertedImage
                ' reads BlockImageColorInMenu, so with the flag off it receives no registered
                ' color.
                Braretix.Shared.Runtime.CustomizablePropertyManager.AddPropertyValue(GetType(Gpl.Model.Shapes.Blocks.Block), "ChangeBlockImageColorInMenu", True)
                Braretix.Shared.Runtime.CustomizablePropertyManager.AddPropertyValue(GetType(Gpl.Model.Shapes.Blocks.Block), "BlockImageColorInMenu", Me.BaseApplicationColor)
            End If

            ' Same pattern for trees, using the same green base application color.
            If Me.ChangeBlockImageColorInTree Then
                Braretix.Shared.Runtime.CustomizablePropertyManager.AddPropertyValue(GetType(Gpl.Model.Shapes.Blocks.Block), "ChangeBlockImageColorInTree", True)
                Braretix.Shared.Runtime.CustomizablePropertyManager.AddPropertyValue(GetType(Gpl.Model.Shapes.Blocks.Block), "BlockImageColorInTree", Me.BaseApplicationColor)
            End If
        End Sub
        ''' <summary>
        ''' Registers images for the network object tree controls and the list view's sort arrows.
        ''' </summary>
        Private Sub SetWinImages()
            Braretix.Shared.Runtime.CustomizablePropertyManager.AddPropertyValue(GetType(Network.Win.ObjectTree.PropertyContainerDisplayableObject), "Rename", Me.GetApplicationImage("Rename"))
            Braretix.Shared.Runtime.CustomizablePropertyManager.AddPropertyValue(GetType(Network.Win.UnitPropertyEditor), "Folder", Me.GetApplicationImage("Folder"))

            Braretix.Shared.Runtime.CustomizablePropertyManager.AddPropertyValue(GetType(Network.Win.ObjectTree.DisplayableObjectGroup), "Delete", Me.GetApplicationImage("Delete"))
            Braretix.Shared.Runtime.CustomizablePropertyManager.AddPropertyValue(GetType(Network.Win.ObjectTree.DisplayableObjectGroup), "Folder", Me.GetApplicationImage("Folder"))
            Braretix.Shared.Runtime.CustomizablePropertyManager.AddPropertyValue(GetType(Network.Win.ObjectTree.DisplayableObjectGroup), "LedGreen", Me.GetApplicationImage("LedGreen"))

            'ObjectTree
            Braretix.Shared.Runtime.CustomizablePropertyManager.AddPropertyValue(GetType(Network.Win.ObjectTree.ObjectTreeDisplayer), "Images", True)
            ' ShowHideDetails uses the Properties image and Search uses Zoom; the keys and
            ' resource names differ on purpose at those entries.
            Braretix.Shared.Runtime.CustomizablePropertyManager.AddPropertyValue(GetType(Network.Win.ObjectTree.ObjectTreeDisplayer), "GoBack", Me.GetApplicationImage("GoBack"))
            Braretix.Shared.Runtime.CustomizablePropertyManager.AddPropertyValue(GetType(Network.Win.ObjectTree.ObjectTreeDisplayer), "GoForward", Me.GetApplicationImage("GoForward"))
            Braretix.Shared.Runtime.CustomizablePropertyManager.AddPropertyValue(GetType(Network.Win.ObjectTree.ObjectTreeDisplayer), "ShowHideTree", Me.GetApplicationImage("ShowHideTree"))
            Braretix.Shared.Runtime.CustomizablePropertyManager.AddPropertyValue(GetType(Network.Win.ObjectTree.ObjectTreeDisplayer), "ShowHideDetails", Me.GetApplicationImage("Properties"))
            Braretix.Shared.Runtime.CustomizablePropertyManager.AddPropertyValue(GetType(Network.Win.ObjectTree.ObjectTreeDisplayer), "CollapseAll", Me.GetApplicationImage("CollapseAll"))
            Braretix.Shared.Runtime.CustomizablePropertyManager.AddPropertyValue(GetType(Network.Win.ObjectTree.ObjectTreeDisplayer), "ExpandAll", Me.GetApplicationImage("ExpandAll"))
            Braretix.Shared.Runtime.CustomizablePropertyManager.AddPropertyValue(GetType(Network.Win.ObjectTree.ObjectTreeDisplayer), "Search", Me.GetApplicationImage("Zoom"))
            Braretix.Shared.Runtime.CustomizablePropertyManager.AddPropertyValue(GetType(Network.Win.ObjectTree.ObjectTreeDisplayer), "CriticalError", Me.GetApplicationImage("CriticalError"))

            'CustomPropertyGrid (Win assembly)
            Braretix.Shared.Runtime.CustomizablePropertyManager.AddPropertyValue(GetType(Braretix.Win.Controls.ListView), "SortDownImage", Me.GetApplicationImage("DownDirection"))
            Braretix.Shared.Runtime.CustomizablePropertyManager.AddPropertyValue(GetType(Braretix.Win.Controls.ListView), "SortUpImage", Me.GetApplicationImage("UpDirection"))
        End Sub

        ''' <summary>
        ''' Records dock tab backups, then registers the resource stores that other components read
        ''' by name.
        ''' </summary>
        Private Sub SetResourceImages()
            ' Must run before ApplicationImages is registered below, because it reads whatever
            ' store was already registered under that key.
            SetRestoreImages()

            'ApplicationImages for the 'Skin' module.
            Dim myApplicationImage As New Braretix.Shared.Runtime.ResourceObjectStore(My.Resources.Graphics.ApplicationImages.ResourceManager)

            ' One store instance serves three names, so ApplicationImages, GplResourceImages and
            ' Braretix.Win.Resources share one lookup over the skin's application images.
            Braretix.Shared.Runtime.CustomizablePropertyManager.AddPropertyValue(GetType(Braretix.Shared.Runtime.ResourceObjectStore), "ApplicationImages", myApplicationImage)

            ' The same store object is registered under three keys, so a change to that object is
            ' seen under all three names.
            Braretix.Shared.Runtime.CustomizablePropertyManager.AddPropertyValue(GetType(Braretix.Shared.Runtime.ResourceObjectStore), "GplResourceImages", myApplicationImage)


            Braretix.Shared.Runtime.CustomizablePropertyManager.AddPropertyValue(GetType(Braretix.Shared.Runtime.ResourceObjectStore), "Braretix.Win.Resources", myApplicationImage)

            ' Registered before the BlockImages store that follows.
            Braretix.Shared.Runtime.CustomizablePropertyManager.AddPropertyValue(GetType(Braretix.Gpl.Model.Shapes.Blocks.Block), "ChangeImage", True)
            'Change the thumbnail shape image with the fore-color changed to be on the same format as the code library blocks images.
            'BlockImages for the 'Skin' module.
            Braretix.Shared.Runtime.CustomizablePropertyManager.AddPropertyValue(GetType(Braretix.Shared.Runtime.ResourceObjectStore), "BlockImages",
                New Skin.Actions.ResourceImageConversionManager(My.Resources.Graphics.BlockImages.ResourceManager, Me.BlockImageForeColor))

            'Store others resources for the 'Skin' module.
            Braretix.Shared.Runtime.CustomizablePropertyManager.AddPropertyValue(GetType(Braretix.Shared.Runtime.ResourceObjectStore), "Network.Win",
                New Braretix.Shared.Runtime.ResourceObjectStore(My.Resources.NetworkWinImages.ResourceManager))
            ' Each of these three stores is a new ResourceObjectStore over its own resource set.
            Braretix.Shared.Runtime.CustomizablePropertyManager.AddPropertyValue(GetType(Braretix.Shared.Runtime.ResourceObjectStore), "TrendLogImages",
                New Braretix.Shared.Runtime.ResourceObjectStore(My.Resources.Graphics.TrendLog.ResourceManager))
            Braretix.Shared.Runtime.CustomizablePropertyManager.AddPropertyValue(GetType(Braretix.Shared.Runtime.ResourceObjectStore), "SchduleImage",
                New Braretix.Shared.Runtime.ResourceObjectStore(My.Resources.SchedulerResource.ResourceManager))

        End Sub

        ''' <summary>
        ''' Saves clones of the default tab images keyed by pane caption, for RestoreDockAreas. It
        ''' reads the ApplicationImages store registered before this run; when that lookup returns
        ''' Nothing, no backup is stored.
        ''' </summary>
        Private Sub SetRestoreImages()
            ' The cast throws if something other than a ResourceObjectStore was registered under
            ' this key.
            Dim _DefaultImages As Braretix.Shared.Runtime.ResourceObjectStore = CType(CustomizablePropertyManager.GetPropertyValue(GetType(Braretix.Shared.Runtime.ResourceObjectStore), "ApplicationImages"), Braretix.Shared.Runtime.ResourceObjectStore)
            ' On the first Register no earlier store is expected under this key, which is why the
            ' Nothing case must be skipped quietly.
            If Not _DefaultImages Is Nothing Then


                'Link with the needed images and not the clone...
                Dim _OriginalImages As New Dictionary(Of String, Bitmap)
                ' Clone gives a bitmap independent of the resource manager's object. A name that
                ' is missing from the resources makes the cast yield Nothing and Clone throw,
                ' which ends ExecuteActions.
                _OriginalImages.Add("Toolbox", CType(CType(_DefaultImages.ResourceManager.GetObject("Toolbox"), Bitmap).Clone, Bitmap))
                _OriginalImages.Add("Code Library", CType(CType(_DefaultImages.ResourceManager.GetObject("CodeLibrary"), Bitmap).Clone, Bitmap))
                _OriginalImages.Add("Project Explorer", CType(CType(_DefaultImages.ResourceManager.GetObject("Project"), Bitmap).Clone, Bitmap))
                _OriginalImages.Add("Properties", CType(CType(_DefaultImages.ResourceManager.GetObject("Properties"), Bitmap).Clone, Bitmap))
                _OriginalImages.Add("Error List", CType(CType(_DefaultImages.ResourceManager.GetObject("ErrorList"), Bitmap).Clone, Bitmap))
                _OriginalImages.Add("Statistics", CType(CType(_DefaultImages.ResourceManager.GetObject("Statistics"), Bitmap).Clone, Bitmap))
                _OriginalImages.Add("Resource Viewer", CType(CType(_DefaultImages.ResourceManager.GetObject("ResourcesViewer"), Bitmap).Clone, Bitmap))
                ' Both caption spellings get their own clone of the same resource, so disposing
                ' one during restore cannot affect the other.
                _OriginalImages.Add("Resources Viewer", CType(CType(_DefaultImages.ResourceManager.GetObject("ResourcesViewer"), Bitmap).Clone, Bitmap))
                _OriginalImages.Add("Output", CType(CType(_DefaultImages.ResourceManager.GetObject("Build"), Bitmap).Clone, Bitmap))
                _OriginalImages.Add("Search Results", CType(CType(_DefaultImages.ResourceManager.GetObject("Find"), Bitmap).Clone, Bitmap))
                _OriginalImages.Add("Watch List", CType(CType(_DefaultImages.ResourceManager.GetObject("Watch"), Bitmap).Clone, Bitmap))
                _OriginalImages.Add("Task Viewer", CType(CType(_DefaultImages.ResourceManager.GetObject("Tasks"), Bitmap).Clone, Bitmap))
                ' Keys must match pane captions exactly, since RestoreImages looks them up by
                ' pane.Text.
                CustomizablePropertyManager.AddPropertyValue(GetType(Dictionary(Of String, Bitmap)), "DockControlImages", _OriginalImages)
            End If

        End Sub

        ''' <summary>
        ''' Registers every component setting, then refreshes the toolbox and code library images
        ''' last so they read the values registered above.
        ''' </summary>
        Private Sub SetCustomizablePropertyData()

            'Components images
            Me.SetLedImages()
            ' Registers print preview tool images keyed by tool caption.
            Me.SetPrintPreviewImages()
            ' Registers images for the platform configuration UIs.
            Me.SetUIPlatformImages()

            'Colors
            Me.SetGraphicsColors()
            Me.SetResourceViewersColors()

            ' Registers document view fonts, icons and images.
            Me.SeDocumentViewImages()


            'ApplicationRuntimeImages
            Me.SetApplicationRunTimeImages()

            'Win
            Me.SetWinImages()

            'Network explorer
            Me.SetNetworkExplorerImages()

            'Configuration...
            Me.SetConfigurationImages()

            'Device Info...
            Me.SetDeviceInfoImages()

            'Report...
            Me.SetReportImages()

            'Update toolbox images
            Me.Application.Toolbox.UpdateImages()
            'Update code library images
            Me.Application.CodeLibraryManager.UpdateImages()

        End Sub

#Region "Application Images"
        ''' <summary>
        ''' Public cached lookup in the application image resources. The first successful load
        ''' registers the bitmap and caches it; later calls return the same instance.
        ''' </summary>
        Public Function GetApplicationImage(ByVal name As String) As Bitmap
            ' A name enters the cache only after a successful load, so a missing resource is
            ' looked up again on each call.
            If Me.m_ApplicationImages.ContainsKey(name) Then
                Return Me.m_ApplicationImages(name)
            End If
            ' GetObject returns Nothing for an unknown name; the cast throws if the resource
            ' exists but is not a Bitmap.
            Dim resourceImage As Bitmap = CType(My.Resources.Graphics.ApplicationImages.ResourceManager.GetObject(name), Bitmap)
            If Not resourceImage Is Nothing Then
                ' Runs once per cached name; cache hits skip it.
                Braretix.Shared.Runtime.CustomizablePropertyManager.RegisterImage(resourceImage)
                Me.m_ApplicationImages.Add(name, resourceImage)
            End If
            Return resourceImage
        End Function

        ''' <summary>
        ''' Same cache pattern over the main resources. Tools, pane tabs, ribbon groups and
        ''' registered properties all receive these shared instances.
        ''' </summary>
        Private Function GetMainImage(ByVal name As String) As Bitmap
            If Me.m_MainImages.ContainsKey(name) Then
                Return Me.m_MainImages(name)
            End If
            ' Missing names give Nothing, which callers such as ChangeToolImage and SetImageToPane
            ' treat as keep the current image.
            Dim resourceImage As Bitmap = CType(My.Resources.Main.ResourceManager.GetObject(name), Bitmap)
            If Not resourceImage Is Nothing Then
                Braretix.Shared.Runtime.CustomizablePropertyManager.RegisterImage(resourceImage)
                Me.m_MainImages.Add(name, resourceImage)
            End If
            Return resourceImage
        End Function

        ''' <summary>
        ''' Cached lookup over the block image resources; unlike the other two bitmap getters it
        ''' does not call RegisterImage.
        ''' </summary>
        Private Function GetBlockImage(ByVal name As String) As Bitmap
            If Me.m_BlockImages.ContainsKey(name) Then
                Return Me.m_BlockImages(name)
            End If
            ' The cast throws if the resource is not a Bitmap.
            Dim resourceImage As Bitmap = CType(My.Resources.Graphics.BlockImages.ResourceManager.GetObject(name), Bitmap)
            If Not resourceImage Is Nothing Then
                Me.m_BlockImages.Add(name, resourceImage)
            End If
            Return resourceImage
        End Function

        ''' <summary>
        ''' Cached lookup over the trend log resources, returning Icon objects instead of bitmaps.
        ''' </summary>
        Private Function GetTrendLogImage(ByVal name As String) As Icon
            If Me.m_TrendLogImages.ContainsKey(name) Then
                Return Me.m_TrendLogImages(name)
            End If
            ' The cast throws if the resource is not an Icon.
            Dim resourceIcon As Icon = CType(My.Resources.Graphics.TrendLog.ResourceManager.GetObject(name), Icon)
            If Not resourceIcon Is Nothing Then
                Me.m_TrendLogImages.Add(name, resourceIcon)
            End If
            Return resourceIcon
        End Function
#End Region

#Region "Set Resources Images"
        ''' <summary>
        ''' Builds one image array and a set of named images and registers them identically for
        ''' three scene configurator types. Every image comes from the application cache, so equal
        ''' names share one bitmap.
        ''' </summary>
        Private Sub SetSmartVueImages()

            ' The fourteen entries keep this order, and the same array instance is stored for all
            ' three configurator types.
            Dim images As Bitmap() = New Bitmap() {Me.GetApplicationImage("FullSreen"),
                                                    Me.GetApplicationImage("OpenHS"),
                                                    Me.GetApplicationImage("Registers"),
                                                    Me.GetApplicationImage("Properties"),
                                                    Me.GetApplicationImage("Repeat"),
                                                    Me.GetApplicationImage("SmartVueQuickEdit"),
                                                    Me.GetApplicationImage("Legend"),
                                                    Me.GetApplicationImage("OrgChart"),
                                                    Me.GetApplicationImage("Conditions"),
                                                    Me.GetApplicationImage("CriticalError"),
                                                   Me.GetApplicationImage("SpaceTemp"),
                                                   Me.GetApplicationImage("Dew"),
                                                   Me.GetApplicationImage("Cloud"),
                                                   Me.GetApplicationImage("Eye")}

            ' Each type gets a reference to the same array, not a copy.
            Braretix.Shared.Runtime.CustomizablePropertyManager.AddPropertyValue(GetType(Braretix.Gpl.UI.UIPlatforms.ShortStack.SmartVueSceneConfigurator), "Images", images)
            Braretix.Shared.Runtime.CustomizablePropertyManager.AddPropertyValue(GetType(Braretix.Gpl.UI.UIPlatforms.Bacnet.SmartVueSceneConfigurator), "Images", images)
            Braretix.Shared.Runtime.CustomizablePropertyManager.AddPropertyValue(GetType(Braretix.Gpl.UI.UIPlatforms.IP.IPSmartVueSceneConfigurator), "Images", images)

            ' Conditions and AddCondition share one cached bitmap.
            Braretix.Shared.Runtime.CustomizablePropertyManager.AddPropertyValue(GetType(Braretix.Gpl.UI.UIPlatforms.ShortStack.SmartVueSceneConfigurator), "Conditions", Me.GetApplicationImage("Conditions"))
            Braretix.Shared.Runtime.CustomizablePropertyManager.AddPropertyValue(GetType(Braretix.Gpl.UI.UIPlatforms.ShortStack.SmartVueSceneConfigurator), "AddCondition", Me.GetApplicationImage("Conditions"))

            Braretix.Shared.Runtime.CustomizablePropertyManager.AddPropertyValue(GetType(Braretix.Gpl.UI.UIPlatforms.Bacnet.SmartVueSceneConfigurator), "Conditions", Me.GetApplicationImage("Conditions"))
            Braretix.Shared.Runtime.CustomizablePropertyManager.AddPropertyValue(GetType(Braretix.Gpl.UI.UIPlatforms.Bacnet.SmartVueSceneConfigurator), "AddCondition", Me.GetApplicationImage("Conditions"))

            Braretix.Shared.Runtime.CustomizablePropertyManager.AddPropertyValue(GetType(Braretix.Gpl.UI.UIPlatforms.IP.IPSmartVueSceneConfigurator), "Conditions", Me.GetApplicationImage("Conditions"))
            Braretix.Shared.Runtime.CustomizablePropertyManager.AddPropertyValue(GetType(Braretix.Gpl.UI.UIPlatforms.IP.IPSmartVueSceneConfigurator), "AddCondition", Me.GetApplicationImage("Conditions"))

            Braretix.Shared.Runtime.CustomizablePropertyManager.AddPropertyValue(GetType(Braretix.Gpl.UI.UIPlatforms.ShortStack.SmartVueSceneConfigurator), "Rename", Me.GetApplicationImage("Rename"))
            Braretix.Shared.Runtime.CustomizablePropertyManager.AddPropertyValue(GetType(Braretix.Gpl.UI.UIPlatforms.Bacnet.SmartVueSceneConfigurator), "Rename", Me.GetApplicationImage("Rename"))
            Braretix.Shared.Runtime.CustomizablePropertyManager.AddPropertyValue(GetType(Braretix.Gpl.UI.UIPlatforms.IP.IPSmartVueSceneConfigurator), "Rename", Me.GetApplicationImage("Rename"))

            Braretix.Shared.Runtime.CustomizablePropertyManager.AddPropertyValue(GetType(Braretix.Gpl.UI.UIPlatforms.ShortStack.SmartVueSceneConfigurator), "Delete", Me.GetApplicationImage("Delete"))
            Braretix.Shared.Runtime.CustomizablePropertyManager.AddPropertyValue(GetType(Braretix.Gpl.UI.UIPlatforms.Bacnet.SmartVueSceneConfigurator), "Delete", Me.GetApplicationImage("Delete"))
            Braretix.Shared.Runtime.CustomizablePropertyManager.AddPropertyValue(GetType(Braretix.Gpl.UI.UIPlatforms.IP.IPSmartVueSceneConfigurator), "Delete", Me.GetApplicationImage("Delete"))

            Braretix.Shared.Runtime.CustomizablePropertyManager.AddPropertyValue(GetType(Braretix.Gpl.UI.UIPlatforms.ShortStack.SmartVueSceneConfigurator), "Registers", Me.GetApplicationImage("Registers"))
            Braretix.Shared.Runtime.CustomizablePropertyManager.AddPropertyValue(GetType(Braretix.Gpl.UI.UIPlatforms.ShortStack.SmartVueSceneConfigurator), "AddRegister", Me.GetApplicationImage("Registers"))
            Braretix.Shared.Runtime.CustomizablePropertyManager.AddPropertyValue(GetType(Braretix.Gpl.UI.UIPlatforms.Bacnet.SmartVueSceneConfigurator), "Registers", Me.GetApplicationImage("Registers"))
            Braretix.Shared.Runtime.CustomizablePropertyManager.AddPropertyValue(GetType(Braretix.Gpl.UI.UIPlatforms.Bacnet.SmartVueSceneConfigurator), "AddRegister", Me.GetApplicationImage("Registers"))
            Braretix.Shared.Runtime.CustomizablePropertyManager.AddPropertyValue(GetType(Braretix.Gpl.UI.UIPlatforms.IP.IPSmartVueSceneConfigurator), "Registers", Me.GetApplicationImage("Registers"))
            Braretix.Shared.Runtime.CustomizablePropertyManager.AddPropertyValue(GetType(Braretix.Gpl.UI.UIPlatforms.IP.IPSmartVueSceneConfigurator), "AddRegister", Me.GetApplicationImage("Registers"))
            Braretix.Shared.Runtime.CustomizablePropertyManager.AddPropertyValue(GetType(Braretix.Gpl.UI.UIPlatforms.ShortStack.SmartVueSceneConfigurator), "StandardRegisters", Me.GetApplicationImage("StandardRegisters"))
            Braretix.Shared.Runtime.CustomizablePropertyManager.AddPropertyValue(GetType(Braretix.Gpl.UI.UIPlatforms.Bacnet.SmartVueSceneConfigurator), "StandardRegisters", Me.GetApplicationImage("StandardRegisters"))
            Braretix.Shared.Runtime.CustomizablePropertyManager.AddPropertyValue(GetType(Braretix.Gpl.UI.UIPlatforms.IP.IPSmartVueSceneConfigurator), "StandardRegisters", Me.GetApplicationImage("StandardRegisters"))
            Braretix.Shared.Runtime.CustomizablePropertyManager.AddPropertyValue(GetType(Braretix.Gpl.UI.UIPlatforms.Bacnet.SmartVueSceneConfigurator), "SharedRegisters", Me.GetApplicationImage("SharedRegisters"))
            Braretix.Shared.Runtime.CustomizablePropertyManager.AddPropertyValue(GetType(Braretix.Gpl.UI.UIPlatforms.ShortStack.SmartVueSceneConfigurator), "SharedRegisters", Me.GetApplicationImage("SharedRegisters"))
            Braretix.Shared.Runtime.CustomizablePropertyManager.AddPropertyValue(GetType(Braretix.Gpl.UI.UIPlatforms.IP.IPSmartVueSceneConfigurator), "SharedRegisters", Me.GetApplicationImage("SharedRegisters"))

            Braretix.Shared.Runtime.CustomizablePropertyManager.AddPropertyValue(GetType(Braretix.Gpl.UI.UIPlatforms.ShortStack.SmartVueSceneConfigurator), "Enumerations", Me.GetApplicationImage("Properties"))
            Braretix.Shared.Runtime.CustomizablePropertyManager.AddPropertyValue(GetType(Braretix.Gpl.UI.UIPlatforms.ShortStack.SmartVueSceneConfigurator), "AddEnumeration", Me.GetApplicationImage("Properties"))
            Braretix.Shared.Runtime.CustomizablePropertyManager.AddPropertyValue(GetType(Braretix.Gpl.UI.UIPlatforms.ShortStack.SmartVueSceneConfigurator), "AddSubMenu", Me.GetApplicationImage("Properties"))
            Braretix.Shared.Runtime.CustomizablePropertyManager.AddPropertyValue(GetType(Braretix.Gpl.UI.UIPlatforms.Bacnet.SmartVueSceneConfigurator), "AddSubMenu", Me.GetApplicationImage("Properties"))
            Braretix.Shared.Runtime.CustomizablePropertyManager.AddPropertyValue(GetType(Braretix.Gpl.UI.UIPlatforms.Bacnet.SmartVueSceneConfigurator), "Enumerations", Me.GetApplicationImage("Properties"))
            Braretix.Shared.Runtime.CustomizablePropertyManager.AddPropertyValue(GetType(Braretix.Gpl.UI.UIPlatforms.Bacnet.SmartVueSceneConfigurator), "AddEnumeration", Me.GetApplicationImage("Properties"))
            Braretix.Shared.Runtime.CustomizablePropertyManager.AddPropertyValue(GetType(Braretix.Gpl.UI.UIPlatforms.IP.IPSmartVueSceneConfigurator), "AddSubMenu", Me.GetApplicationImage("Properties"))
            Braretix.Shared.Runtime.CustomizablePropertyManager.AddPropertyValue(GetType(Braretix.Gpl.UI.UIPlatforms.IP.IPSmartVueSceneConfigurator), "Enumerations", Me.GetApplicationImage("Properties"))
            Braretix.Shared.Runtime.CustomizablePropertyManager.AddPropertyValue(GetType(Braretix.Gpl.UI.UIPlatforms.IP.IPSmartVueSceneConfigurator), "AddEnumeration", Me.GetApplicationImage("Properties"))

            Braretix.Shared.Runtime.CustomizablePropertyManager.AddPropertyValue(GetType(Braretix.Gpl.UI.UIPlatforms.ShortStack.SmartVueSceneConfigurator), "ModuleOptions", Me.GetApplicationImage("EditProperty"))
            Braretix.Shared.Runtime.CustomizablePropertyManager.AddPropertyValue(GetType(Braretix.Gpl.UI.UIPlatforms.ShortStack.SmartVueSceneConfigurator), "SharedOptions", Me.GetApplicationImage("EditProperty"))
            Braretix.Shared.Runtime.CustomizablePropertyManager.AddPropertyValue(GetType(Braretix.Gpl.UI.UIPlatforms.Bacnet.SmartVueSceneConfigurator), "ModuleOptions", Me.GetApplicationImage("EditProperty"))
            Braretix.Shared.Runtime.CustomizablePropertyManager.AddPropertyValue(GetType(Braretix.Gpl.UI.UIPlatforms.Bacnet.SmartVueSceneConfigurator), "SharedOptions", Me.GetApplicationImage("EditProperty"))
            Braretix.Shared.Runtime.CustomizablePropertyManager.AddPropertyValue(GetType(Braretix.Gpl.UI.UIPlatforms.IP.IPSmartVueSceneConfigurator), "ModuleOptions", Me.GetApplicationImage("EditProperty"))
            Braretix.Shared.Runtime.CustomizablePropertyManager.AddPropertyValue(GetType(Braretix.Gpl.UI.UIPlatforms.IP.IPSmartVueSceneConfigurator), "SharedOptions", Me.GetApplicationImage("EditProperty"))

            Braretix.Shared.Runtime.CustomizablePropertyManager.AddPropertyValue(GetType(Braretix.Gpl.UI.UIPlatforms.ShortStack.SmartVueSceneConfigurator), "AddSpecialScene", Me.GetApplicationImage("Scene"))
            Braretix.Shared.Runtime.CustomizablePropertyManager.AddPropertyValue(GetType(Braretix.Gpl.UI.UIPlatforms.ShortStack.SmartVueSceneConfigurator), "AddCustomScene", Me.GetApplicationImage("Scene"))
            Braretix.Shared.Runtime.CustomizablePropertyManager.AddPropertyValue(GetType(Braretix.Gpl.UI.UIPlatforms.Bacnet.SmartVueSceneConfigurator), "AddSpecialScene", Me.GetApplicationImage("Scene"))
            Braretix.Shared.Runtime.CustomizablePropertyManager.AddPropertyValue(GetType(Braretix.Gpl.UI.UIPlatforms.Bacnet.SmartVueSceneConfigurator), "AddCustomScene", Me.GetApplicationImage("Scene"))
            Braretix.Shared.Runtime.CustomizablePropertyManager.AddPropertyValue(GetType(Braretix.Gpl.UI.UIPlatforms.IP.IPSmartVueSceneConfigurator), "AddSpecialScene", Me.GetApplicationImage("Scene"))
            Braretix.Shared.Runtime.CustomizablePropertyManager.AddPropertyValue(GetType(Braretix.Gpl.UI.UIPlatforms.IP.IPSmartVueSceneConfigurator), "AddCustomScene", Me.GetApplicationImage("Scene"))

            Braretix.Shared.Runtime.CustomizablePropertyManager.AddPropertyValue(GetType(Braretix.Gpl.UI.UIPlatforms.ShortStack.SmartVueSceneConfigurator), "Cut", Me.GetApplicationImage("Cut"))
            Braretix.Shared.Runtime.CustomizablePropertyManager.AddPropertyValue(GetType(Braretix.Gpl.UI.UIPlatforms.Bacnet.SmartVueSceneConfigurator), "Cut", Me.GetApplicationImage("Cut"))
            Braretix.Shared.Runtime.CustomizablePropertyManager.AddPropertyValue(GetType(Braretix.Gpl.UI.UIPlatforms.IP.IPSmartVueSceneConfigurator), "Cut", Me.GetApplicationImage("Cut"))
            Braretix.Shared.Runtime.CustomizablePropertyManager.AddPropertyValue(GetType(Braretix.Gpl.UI.UIPlatforms.ShortStack.SmartVueSceneConfigurator), "Copy", Me.GetApplicationImage("Copy"))
            Braretix.Shared.Runtime.CustomizablePropertyManager.AddPropertyValue(GetType(Braretix.Gpl.UI.UIPlatforms.Bacnet.SmartVueSceneConfigurator), "Copy", Me.GetApplicationImage("Copy"))
            Braretix.Shared.Runtime.CustomizablePropertyManager.AddPropertyValue(GetType(Braretix.Gpl.UI.UIPlatforms.IP.IPSmartVueSceneConfigurator), "Copy", Me.GetApplicationImage("Copy"))
            Braretix.Shared.Runtime.CustomizablePropertyManager.AddPropertyValue(GetType(Braretix.Gpl.UI.UIPlatforms.ShortStack.SmartVueSceneConfigurator), "Paste", Me.GetApplicationImage("Paste"))
            Braretix.Shared.Runtime.CustomizablePropertyManager.AddPropertyValue(GetType(Braretix.Gpl.UI.UIPlatforms.Bacnet.SmartVueSceneConfigurator), "Paste", Me.GetApplicationImage("Paste"))
            Braretix.Shared.Runtime.CustomizablePropertyManager.AddPropertyValue(GetType(Braretix.Gpl.UI.UIPlatforms.IP.IPSmartVueSceneConfigurator), "Paste", Me.GetApplicationImage("Paste"))

        End Sub
        ''' <summary>
        ''' Registers status images for firmware upgrade reports, synchronization results, one
        ''' network variable configuration and the status bar logging target.
        ''' </summary>
        Private Sub SetReportImages()
            ' Order is OK, Warning, CriticalError, Information; both report types receive this
            ' same array.
            Dim reportImages As Bitmap() = {Me.GetApplicationImage("OK"),
                                            Me.GetApplicationImage("Warning"),
                                            Me.GetApplicationImage("CriticalError"),
                                            Me.GetApplicationImage("Information")}
            ' Consumers of this array see a different order from the synchronization array below,
            ' which starts with CriticalError.
            Braretix.Shared.Runtime.CustomizablePropertyManager.AddPropertyValue(GetType(Braretix.Gpl.UI.UIPlatforms.Bacnet.FirmwareUpgrade.Report), "Images", reportImages)
            Braretix.Shared.Runtime.CustomizablePropertyManager.AddPropertyValue(GetType(Braretix.Gpl.UI.UIPlatforms.ShortStack.FirmwareUpgrade.Report), "Images", reportImages)
            'SynchronizedResource
            Braretix.Shared.Runtime.CustomizablePropertyManager.AddPropertyValue(GetType(Braretix.Gpl.UI.UIPlatforms.Synchronization.DeviceResultDisplay), "Images", New Bitmap() {Me.GetApplicationImage("CriticalError"),
                                                                                                                                                               Me.GetApplicationImage("Warning"),
                                                                                                                                                               Me.GetApplicationImage("Information")})
            ' Besides the array, each status image is registered under its own key.
            Braretix.Shared.Runtime.CustomizablePropertyManager.AddPropertyValue(GetType(Braretix.Gpl.UI.UIPlatforms.Synchronization.DeviceResultDisplay), "Information", Me.GetApplicationImage("Information"))
            Braretix.Shared.Runtime.CustomizablePropertyManager.AddPropertyValue(GetType(Braretix.Gpl.UI.UIPlatforms.Synchronization.DeviceResultDisplay), "Warning", Me.GetApplicationImage("Warning"))
            Braretix.Shared.Runtime.CustomizablePropertyManager.AddPropertyValue(GetType(Braretix.Gpl.UI.UIPlatforms.Synchronization.DeviceResultDisplay), "CriticalError", Me.GetApplicationImage("CriticalError"))

            Braretix.Shared.Runtime.CustomizablePropertyManager.AddPropertyValue(GetType(Braretix.Gpl.UI.UIPlatforms.NeuronChip.NetworkVariableInputConfiguration), "Warning", Me.GetApplicationImage("Warning"))
            Braretix.Shared.Runtime.CustomizablePropertyManager.AddPropertyValue(GetType(Braretix.Gpl.UI.UIPlatforms.NeuronChip.NetworkVariableInputConfiguration), "Warning", Me.GetApplicationImage("Warning"))

            'StatusBar MessageTarget...
            Braretix.Shared.Runtime.CustomizablePropertyManager.AddPropertyValue(GetType(Braretix.Gpl.UI.Logging.UltraStatusBarTarget), "Information", Me.GetApplicationImage("Information"))
            ' The three status images registered for the status bar target are the same cached
            ' instances used above.
            Braretix.Shared.Runtime.CustomizablePropertyManager.AddPropertyValue(GetType(Braretix.Gpl.UI.Logging.UltraStatusBarTarget), "Warning", Me.GetApplicationImage("Warning"))
            Braretix.Shared.Runtime.CustomizablePropertyManager.AddPropertyValue(GetType(Braretix.Gpl.UI.Logging.UltraStatusBarTarget), "CriticalError", Me.GetApplicationImage("CriticalError"))

        End Sub

        ''' <summary>
        ''' Registers device information images for the three platform families; DeviceOnline and
        ''' DeviceNotCommissionned come from the main resources, the others from the application
        ''' resources.
        ''' </summary>
        Private Sub SetDeviceInfoImages()
            Braretix.Shared.Runtime.CustomizablePropertyManager.AddPropertyValue(GetType(Braretix.Gpl.UI.UIPlatforms.ShortStack.DeviceInformation), "RepeatHS", Me.GetApplicationImage("RepeatHS"))
            Braretix.Shared.Runtime.CustomizablePropertyManager.AddPropertyValue(GetType(Braretix.Gpl.UI.UIPlatforms.Bacnet.DeviceInformation), "RepeatHS", Me.GetApplicationImage("RepeatHS"))
            Braretix.Shared.Runtime.CustomizablePropertyManager.AddPropertyValue(GetType(Braretix.Gpl.UI.UIPlatforms.Bacnet.ExternalPointConfiguration), "RepeatHS", Me.GetApplicationImage("RepeatHS"))

            Braretix.Shared.Runtime.CustomizablePropertyManager.AddPropertyValue(GetType(Braretix.Gpl.UI.UIPlatforms.ShortStack.DeviceInformation), "Copy", Me.GetApplicationImage("Copy"))
            Braretix.Shared.Runtime.CustomizablePropertyManager.AddPropertyValue(GetType(Braretix.Gpl.UI.UIPlatforms.Bacnet.DeviceInformation), "Copy", Me.GetApplicationImage("Copy"))

            Braretix.Shared.Runtime.CustomizablePropertyManager.AddPropertyValue(GetType(Braretix.Gpl.UI.UIPlatforms.ShortStack.DeviceInformation), "DeviceOnline", Me.GetMainImage("DeviceOnline"))
            Braretix.Shared.Runtime.CustomizablePropertyManager.AddPropertyValue(GetType(Braretix.Gpl.UI.UIPlatforms.Bacnet.DeviceInformation), "DeviceOnline", Me.GetMainImage("DeviceOnline"))

            Braretix.Shared.Runtime.CustomizablePropertyManager.AddPropertyValue(GetType(Braretix.Gpl.UI.UIPlatforms.ShortStack.DeviceInformation), "DeviceNotCommissionned", Me.GetMainImage("DeviceNotCommissionned"))
            Braretix.Shared.Runtime.CustomizablePropertyManager.AddPropertyValue(GetType(Braretix.Gpl.UI.UIPlatforms.Bacnet.DeviceInformation), "DeviceNotCommissionned", Me.GetMainImage("DeviceNotCommissionned"))


            'BACnetIP
            'Device info
            Braretix.Shared.Runtime.CustomizablePropertyManager.AddPropertyValue(GetType(Braretix.Gpl.UI.UIPlatforms.IP.BacnetIPDeviceInformation), "RepeatHS", Me.GetApplicationImage("RepeatHS"))
            Braretix.Shared.Runtime.CustomizablePropertyManager.AddPropertyValue(GetType(Braretix.Gpl.UI.UIPlatforms.IP.BacnetIPDeviceInformation), "Copy", Me.GetApplicationImage("Copy"))

            Braretix.Shared.Runtime.CustomizablePropertyManager.AddPropertyValue(GetType(Braretix.Gpl.UI.UIPlatforms.IP.BacnetIPDeviceInformation), "DeviceOnline", Me.GetMainImage("DeviceOnline"))
            Braretix.Shared.Runtime.CustomizablePropertyManager.AddPropertyValue(GetType(Braretix.Gpl.UI.UIPlatforms.IP.BacnetIPDeviceInformation), "DeviceNotCommissionned", Me.GetMainImage("DeviceNotCommissionned"))

        End Sub

        ''' <summary>
        ''' Registers lookup table, enumeration and enumeration selector images for the platform
        ''' families, then finishes with the scene configurator images.
        ''' </summary>
        Private Sub SetConfigurationImages()
            ' The Images flag is set to True for each configuration type before its individual
            ' images.
            Braretix.Shared.Runtime.CustomizablePropertyManager.AddPropertyValue(GetType(Braretix.Gpl.UI.UIPlatforms.Bacnet.LookupTableConfiguration), "Images", True)
            Braretix.Shared.Runtime.CustomizablePropertyManager.AddPropertyValue(GetType(Braretix.Gpl.UI.UIPlatforms.ShortStack.LookupTableConfiguration), "Images", True)

            Braretix.Shared.Runtime.CustomizablePropertyManager.AddPropertyValue(GetType(Braretix.Gpl.UI.UIPlatforms.Bacnet.LookupTableConfiguration), "AddMultiple", Me.GetApplicationImage("AddMultiple"))
            Braretix.Shared.Runtime.CustomizablePropertyManager.AddPropertyValue(GetType(Braretix.Gpl.UI.UIPlatforms.ShortStack.LookupTableConfiguration), "AddMultiple", Me.GetApplicationImage("AddMultiple"))

            Braretix.Shared.Runtime.CustomizablePropertyManager.AddPropertyValue(GetType(Braretix.Gpl.UI.UIPlatforms.Bacnet.LookupTableConfiguration), "AddSingle", Me.GetApplicationImage("AddSingle"))
            Braretix.Shared.Runtime.CustomizablePropertyManager.AddPropertyValue(GetType(Braretix.Gpl.UI.UIPlatforms.ShortStack.LookupTableConfiguration), "AddSingle", Me.GetApplicationImage("AddSingle"))

            Braretix.Shared.Runtime.CustomizablePropertyManager.AddPropertyValue(GetType(Braretix.Gpl.UI.UIPlatforms.Bacnet.LookupTableConfiguration), "AddSingleLarge", Me.GetApplicationImage("AddSingleLarge"))
            Braretix.Shared.Runtime.CustomizablePropertyManager.AddPropertyValue(GetType(Braretix.Gpl.UI.UIPlatforms.ShortStack.LookupTableConfiguration), "AddSingleLarge", Me.GetApplicationImage("AddSingleLarge"))

            Braretix.Shared.Runtime.CustomizablePropertyManager.AddPropertyValue(GetType(Braretix.Gpl.UI.UIPlatforms.Bacnet.LookupTableConfiguration), "CreateNewTable", Me.GetApplicationImage("CreateNewTable"))
            Braretix.Shared.Runtime.CustomizablePropertyManager.AddPropertyValue(GetType(Braretix.Gpl.UI.UIPlatforms.ShortStack.LookupTableConfiguration), "CreateNewTable", Me.GetApplicationImage("CreateNewTable"))

            Braretix.Shared.Runtime.CustomizablePropertyManager.AddPropertyValue(GetType(Braretix.Gpl.UI.UIPlatforms.Bacnet.LookupTableConfiguration), "ImportFromFile", Me.GetApplicationImage("ImportFromFile"))
            Braretix.Shared.Runtime.CustomizablePropertyManager.AddPropertyValue(GetType(Braretix.Gpl.UI.UIPlatforms.ShortStack.LookupTableConfiguration), "ImportFromFile", Me.GetApplicationImage("ImportFromFile"))

            Braretix.Shared.Runtime.CustomizablePropertyManager.AddPropertyValue(GetType(Braretix.Gpl.UI.UIPlatforms.Bacnet.LookupTableConfiguration), "RemoveSingle", Me.GetApplicationImage("RemoveSingle"))
            Braretix.Shared.Runtime.CustomizablePropertyManager.AddPropertyValue(GetType(Braretix.Gpl.UI.UIPlatforms.ShortStack.LookupTableConfiguration), "RemoveSingle", Me.GetApplicationImage("RemoveSingle"))

            Braretix.Shared.Runtime.CustomizablePropertyManager.AddPropertyValue(GetType(Braretix.Gpl.UI.UIPlatforms.Bacnet.LookupTableConfiguration), "SaveToFile", Me.GetApplicationImage("SaveToFile"))
            Braretix.Shared.Runtime.CustomizablePropertyManager.AddPropertyValue(GetType(Braretix.Gpl.UI.UIPlatforms.ShortStack.LookupTableConfiguration), "SaveToFile", Me.GetApplicationImage("SaveToFile"))

            'Enumeration
            Braretix.Shared.Runtime.CustomizablePropertyManager.AddPropertyValue(GetType(Braretix.Gpl.UI.UIPlatforms.ConfigureCustomEnumerations), "Images", True)

            Braretix.Shared.Runtime.CustomizablePropertyManager.AddPropertyValue(GetType(UIPlatforms.ConfigureCustomEnumerations), "Rename", Me.GetApplicationImage("Rename"))
            Braretix.Shared.Runtime.CustomizablePropertyManager.AddPropertyValue(GetType(UIPlatforms.ConfigureCustomEnumerations), "Export", Me.GetApplicationImage("ExportToFile"))
            Braretix.Shared.Runtime.CustomizablePropertyManager.AddPropertyValue(GetType(UIPlatforms.ConfigureCustomEnumerations), "Import", Me.GetApplicationImage("ImportFromFile"))
            Braretix.Shared.Runtime.CustomizablePropertyManager.AddPropertyValue(GetType(UIPlatforms.ConfigureCustomEnumerations), "Duplicate", Me.GetApplicationImage("Copy"))
            Braretix.Shared.Runtime.CustomizablePropertyManager.AddPropertyValue(GetType(UI.UIPlatforms.ConfigureCustomEnumerations), "DeleteEnumeration", GetApplicationImage("RemoveSingle"))
            Braretix.Shared.Runtime.CustomizablePropertyManager.AddPropertyValue(GetType(UI.UIPlatforms.ConfigureCustomEnumerations), "DeleteMember", GetApplicationImage("RemoveSingle"))
            Braretix.Shared.Runtime.CustomizablePropertyManager.AddPropertyValue(GetType(UIPlatforms.ConfigureCustomEnumerations), "AddEnumeration", Me.GetApplicationImage("AddSingle"))
            Braretix.Shared.Runtime.CustomizablePropertyManager.AddPropertyValue(GetType(UIPlatforms.ConfigureCustomEnumerations), "AddMember", Me.GetApplicationImage("AddSingle"))
            Braretix.Shared.Runtime.CustomizablePropertyManager.AddPropertyValue(GetType(UIPlatforms.ConfigureCustomEnumerations), "EditMember", Me.GetApplicationImage("EditProperty"))

            'Enumeration selector
            Braretix.Shared.Runtime.CustomizablePropertyManager.AddPropertyValue(GetType(Braretix.Gpl.UI.UIPlatforms.EnumerationSelector), "RootNodeAsExpandableNode", True)
            ' Registers the Menu image as the selector's default node image.
            Braretix.Shared.Runtime.CustomizablePropertyManager.AddPropertyValue(GetType(Braretix.Gpl.UI.UIPlatforms.EnumerationSelector), "DefaultNodeImage", Me.GetApplicationImage("Menu"))


            'BACnetIP
            Braretix.Shared.Runtime.CustomizablePropertyManager.AddPropertyValue(GetType(Braretix.Gpl.UI.UIPlatforms.IP.BacnetIPLookupTableConfiguration), "Images", True)

            Braretix.Shared.Runtime.CustomizablePropertyManager.AddPropertyValue(GetType(Braretix.Gpl.UI.UIPlatforms.IP.BacnetIPLookupTableConfiguration), "AddMultiple", Me.GetApplicationImage("AddMultiple"))

            Braretix.Shared.Runtime.CustomizablePropertyManager.AddPropertyValue(GetType(Braretix.Gpl.UI.UIPlatforms.IP.BacnetIPLookupTableConfiguration), "AddSingle", Me.GetApplicationImage("AddSingle"))

            Braretix.Shared.Runtime.CustomizablePropertyManager.AddPropertyValue(GetType(Braretix.Gpl.UI.UIPlatforms.IP.BacnetIPLookupTableConfiguration), "AddSingleLarge", Me.GetApplicationImage("AddSingleLarge"))

            Braretix.Shared.Runtime.CustomizablePropertyManager.AddPropertyValue(GetType(Braretix.Gpl.UI.UIPlatforms.IP.BacnetIPLookupTableConfiguration), "CreateNewTable", Me.GetApplicationImage("CreateNewTable"))

            Braretix.Shared.Runtime.CustomizablePropertyManager.AddPropertyValue(GetType(Braretix.Gpl.UI.UIPlatforms.IP.BacnetIPLookupTableConfiguration), "ImportFromFile", Me.GetApplicationImage("ImportFromFile"))

            Braretix.Shared.Runtime.CustomizablePropertyManager.AddPropertyValue(GetType(Braretix.Gpl.UI.UIPlatforms.IP.BacnetIPLookupTableConfiguration), "RemoveSingle", Me.GetApplicationImage("RemoveSingle"))

            Braretix.Shared.Runtime.CustomizablePropertyManager.AddPropertyValue(GetType(Braretix.Gpl.UI.UIPlatforms.IP.BacnetIPLookupTableConfiguration), "SaveToFile", Me.GetApplicationImage("SaveToFile"))

            ' Scene configurator images are registered as part of this step, so they follow the
            ' configuration images in SetCustomizablePropertyData.
            Me.SetSmartVueImages()

        End Sub

        ''' <summary>
        ''' Registers block category colors, port shape forms and colors, editor defaults and the
        ''' scheduler's skin flag. Three-argument FromArgb gives alpha 255. Worked value for the
        ''' thumbnail box: FromArgb with 50 and HeadBackColor keeps red 54, green 66, blue 82 and
        ''' sets alpha to 50.
        ''' </summary>
        Private Sub SetGraphicsColors()
            ' Keys are category names; each value is an opaque color.
            Braretix.Shared.Runtime.CustomizablePropertyManager.AddPropertyValue(GetType(Model.Shapes.Blocks.BlockAppearanceManager), "Comparator", Color.FromArgb(255, 247, 157))
            Braretix.Shared.Runtime.CustomizablePropertyManager.AddPropertyValue(GetType(Model.Shapes.Blocks.BlockAppearanceManager), "Constant", Color.FromArgb(255, 150, 107))
            Braretix.Shared.Runtime.CustomizablePropertyManager.AddPropertyValue(GetType(Model.Shapes.Blocks.BlockAppearanceManager), "Custom", Color.FromArgb(150, 146, 218))
            Braretix.Shared.Runtime.CustomizablePropertyManager.AddPropertyValue(GetType(Model.Shapes.Blocks.BlockAppearanceManager), "General", Color.FromArgb(78, 159, 99))
            Braretix.Shared.Runtime.CustomizablePropertyManager.AddPropertyValue(GetType(Model.Shapes.Blocks.BlockAppearanceManager), "Hvac", Color.FromArgb(156, 126, 202))
            ' SmartSensor and Wireless share one color, as do Hvac and VAV.
            Braretix.Shared.Runtime.CustomizablePropertyManager.AddPropertyValue(GetType(Model.Shapes.Blocks.BlockAppearanceManager), "SmartSensor", Color.FromArgb(255, 210, 108, 149))
            Braretix.Shared.Runtime.CustomizablePropertyManager.AddPropertyValue(GetType(Model.Shapes.Blocks.BlockAppearanceManager), "Wireless", Color.FromArgb(255, 210, 108, 149))
            Braretix.Shared.Runtime.CustomizablePropertyManager.AddPropertyValue(GetType(Model.Shapes.Blocks.BlockAppearanceManager), "NetworkVariableInput", Color.FromArgb(144, 187, 92))
            Braretix.Shared.Runtime.CustomizablePropertyManager.AddPropertyValue(GetType(Model.Shapes.Blocks.BlockAppearanceManager), "NetworkVariableOutput", Color.FromArgb(81, 165, 242))
            Braretix.Shared.Runtime.CustomizablePropertyManager.AddPropertyValue(GetType(Model.Shapes.Blocks.BlockAppearanceManager), "Input", Color.FromArgb(144, 187, 92))
            Braretix.Shared.Runtime.CustomizablePropertyManager.AddPropertyValue(GetType(Model.Shapes.Blocks.BlockAppearanceManager), "Output", Color.FromArgb(81, 165, 242))
            Braretix.Shared.Runtime.CustomizablePropertyManager.AddPropertyValue(GetType(Model.Shapes.Blocks.BlockAppearanceManager), "Logic", Color.FromArgb(255, 242, 105))
            Braretix.Shared.Runtime.CustomizablePropertyManager.AddPropertyValue(GetType(Model.Shapes.Blocks.BlockAppearanceManager), "Math", Color.FromArgb(161, 144, 102))
            Braretix.Shared.Runtime.CustomizablePropertyManager.AddPropertyValue(GetType(Model.Shapes.Blocks.BlockAppearanceManager), "Time", Color.FromArgb(191, 179, 148))
            Braretix.Shared.Runtime.CustomizablePropertyManager.AddPropertyValue(GetType(Model.Shapes.Blocks.BlockAppearanceManager), "Variable", Color.FromArgb(255, 182, 80))
            Braretix.Shared.Runtime.CustomizablePropertyManager.AddPropertyValue(GetType(Model.Shapes.Blocks.BlockAppearanceManager), "VAV", Color.FromArgb(156, 126, 202))
            Braretix.Shared.Runtime.CustomizablePropertyManager.AddPropertyValue(GetType(Model.Shapes.Blocks.BlockAppearanceManager), "Generics", Color.FromArgb(159, 167, 177))

            'Blocks
            Braretix.Shared.Runtime.CustomizablePropertyManager.AddPropertyValue(GetType(Gpl.Graphics.Shapes.Shape), "PaintDarkContour", True)
            Braretix.Shared.Runtime.CustomizablePropertyManager.AddPropertyValue(GetType(Gpl.Graphics.Shapes.Shape), "MustBeConnected", True)

            ' OutGoingTag and SingleInput share one blue, IncomingTag and SingleOutput one green.
            Braretix.Shared.Runtime.CustomizablePropertyManager.AddPropertyValue(GetType(Gpl.Graphics.Shapes.Blocks.OutGoingTag), "Color", Color.FromArgb(255, 100, 177, 247))
            Braretix.Shared.Runtime.CustomizablePropertyManager.AddPropertyValue(GetType(Gpl.Graphics.Shapes.Blocks.IncomingTag), "Color", Color.FromArgb(255, 168, 215, 111))
            Braretix.Shared.Runtime.CustomizablePropertyManager.AddPropertyValue(GetType(Gpl.Graphics.Shapes.Blocks.SingleInput), "Color", Color.FromArgb(255, 100, 177, 247))
            Braretix.Shared.Runtime.CustomizablePropertyManager.AddPropertyValue(GetType(Gpl.Graphics.Shapes.Blocks.SingleOutput), "Color", Color.FromArgb(255, 168, 215, 111))

            Braretix.Shared.Runtime.CustomizablePropertyManager.AddPropertyValue(GetType(Gpl.Graphics.Shapes.Blocks.OutGoingTag), "Form", Gpl.Graphics.Shapes.ShapeForm.Rectangle)
            Braretix.Shared.Runtime.CustomizablePropertyManager.AddPropertyValue(GetType(Gpl.Graphics.Shapes.Blocks.IncomingTag), "Form", Gpl.Graphics.Shapes.ShapeForm.Rectangle)
            Braretix.Shared.Runtime.CustomizablePropertyManager.AddPropertyValue(GetType(Gpl.Graphics.Shapes.Blocks.SinglePortInput), "Form", Gpl.Graphics.Shapes.ShapeForm.Ellips)
            Braretix.Shared.Runtime.CustomizablePropertyManager.AddPropertyValue(GetType(Gpl.Graphics.Shapes.Blocks.SinglePortOutput), "Form", Gpl.Graphics.Shapes.ShapeForm.Triangle)
            Braretix.Shared.Runtime.CustomizablePropertyManager.AddPropertyValue(GetType(Gpl.Graphics.Shapes.Blocks.SinglePortInput), "Color", Color.FromArgb(124, 189, 248))
            Braretix.Shared.Runtime.CustomizablePropertyManager.AddPropertyValue(GetType(Gpl.Graphics.Shapes.Blocks.SinglePortOutput), "Color", Color.FromArgb(182, 221, 134))
            Braretix.Shared.Runtime.CustomizablePropertyManager.AddPropertyValue(GetType(Gpl.Model.Shapes.Blocks.BlockAppearanceManager), "Psychrometric", Color.FromArgb(255, 108, 77, 181))

            Braretix.Shared.Runtime.CustomizablePropertyManager.AddPropertyValue(GetType(Gpl.Graphics.Edit.Formats.FormatManager), "FontSize", 8)
            ' Registers the enumeration member whose value is 0.
            Braretix.Shared.Runtime.CustomizablePropertyManager.AddPropertyValue(GetType(Gpl.Graphics.Edit.GlobalManager), "BackColorStyle", CType(0, Model.Shapes.BackColorStyle))
            Braretix.Shared.Runtime.CustomizablePropertyManager.AddPropertyValue(GetType(Gpl.Graphics.Edit.GlobalManager), "DefaultBlockRounder", 1)
            Braretix.Shared.Runtime.CustomizablePropertyManager.AddPropertyValue(GetType(Gpl.Graphics.Edit.GlobalManager), "PaintShadow", False)
            Braretix.Shared.Runtime.CustomizablePropertyManager.AddPropertyValue(GetType(Gpl.Graphics.Edit.GlobalManager), "BackColor", MainFormBackColor)
            Braretix.Shared.Runtime.CustomizablePropertyManager.AddPropertyValue(GetType(Gpl.Graphics.Edit.GlobalManager), "BackGroundBorderColor", MainFormBorderColor)
            Braretix.Shared.Runtime.CustomizablePropertyManager.AddPropertyValue(GetType(Gpl.Graphics.Edit.GlobalManager), "PaintPort", False)
            Braretix.Shared.Runtime.CustomizablePropertyManager.AddPropertyValue(GetType(Gpl.Graphics.Edit.Colors.ColorManager), "LinkBack", Color.Gray)
            Braretix.Shared.Runtime.CustomizablePropertyManager.AddPropertyValue(GetType(Gpl.Graphics.Edit.Colors.ColorManager), "LinkSelect", Color.Red)
            Braretix.Shared.Runtime.CustomizablePropertyManager.AddPropertyValue(GetType(Gpl.Graphics.Edit.Colors.ColorManager), "ShapeBord", Color.Black)
            Braretix.Shared.Runtime.CustomizablePropertyManager.AddPropertyValue(GetType(Gpl.Graphics.Edit.Colors.ColorManager), "PortBack", Color.Gray)

            'ThumbnailBox
            Braretix.Shared.Runtime.CustomizablePropertyManager.AddPropertyValue(GetType(Gpl.Graphics.ThumbnailBox), "RegionColor", Color.FromArgb(50, HeadBackColor))

            'SchedulerApplication
            Braretix.Shared.Runtime.CustomizablePropertyManager.AddPropertyValue(GetType(Scheduler.SchedulerApplication), "ChangeSkin", True)
            Braretix.Shared.Runtime.CustomizablePropertyManager.AddPropertyValue(GetType(Scheduler.SchedulerApplication), "BackColor", Color.White)

            'All changes must be made one time...
            Braretix.Shared.Runtime.CustomizablePropertyManager.AddPropertyValue(GetType(Boolean), "ChangeGeneralColor", True)

            ' Read back from the managers rather than the fields, so a manager replaced or edited
            ' before Register changes the value stored here.
            Braretix.Shared.Runtime.CustomizablePropertyManager.AddPropertyValue(GetType(Color), "HotTrackColor", Me.ActionToChangeHotTrackingObjectAppearance.BackColor)
            Braretix.Shared.Runtime.CustomizablePropertyManager.AddPropertyValue(GetType(Color), "SelectedColor", Me.ActionToChangeSelectedObjectAppearance.BackColor)
        End Sub

        ''' <summary>
        ''' The selection in the resource view grid uses the same blue as the selected-object
        ''' manager, with black text.
        ''' </summary>
        Private Sub SetResourceViewersColors()
            Braretix.Shared.Runtime.CustomizablePropertyManager.AddPropertyValue(GetType(Braretix.Gpl.UI.UIPlatforms.ResourceViewers.ResourceViewGrid), "SelectionBackColor", Me.SelectedColor)
            Braretix.Shared.Runtime.CustomizablePropertyManager.AddPropertyValue(GetType(Braretix.Gpl.UI.UIPlatforms.ResourceViewers.ResourceViewGrid), "SelectionForeColor", Color.Black)
        End Sub
        ''' <summary>
        ''' Registers trend log toolbar images, styles and colors; two of the images are Icons from
        ''' the trend log resources, the rest are bitmaps.
        ''' </summary>
        Private Sub SetTrendLogImages()
            ' Looks up the application image named ZoomLarg.
            Braretix.Shared.Runtime.CustomizablePropertyManager.AddPropertyValue(GetType(Braretix.Gpl.UI.Forms.TrendLogBaseForm), "Zoom", Me.GetApplicationImage("ZoomLarg"))
            Braretix.Shared.Runtime.CustomizablePropertyManager.AddPropertyValue(GetType(Braretix.Gpl.UI.Forms.TrendLogBaseForm), "ZoomIn", Me.GetApplicationImage("ZoomIn"))
            Braretix.Shared.Runtime.CustomizablePropertyManager.AddPropertyValue(GetType(Braretix.Gpl.UI.Forms.TrendLogBaseForm), "ZoomOut", Me.GetApplicationImage("ZoomOut"))
            ' ImportFromFile and ExportToFile receive Icon objects, not bitmaps.
            Braretix.Shared.Runtime.CustomizablePropertyManager.AddPropertyValue(GetType(Braretix.Gpl.UI.Forms.TrendLogBaseForm), "ImportFromFile", Me.GetTrendLogImage("ImportConfig"))
            Braretix.Shared.Runtime.CustomizablePropertyManager.AddPropertyValue(GetType(Braretix.Gpl.UI.Forms.TrendLogBaseForm), "ExportToFile", Me.GetTrendLogImage("ExportConfig"))
            Braretix.Shared.Runtime.CustomizablePropertyManager.AddPropertyValue(GetType(Braretix.Gpl.UI.Forms.TrendLogBaseForm), "Style", Infragistics.Win.UltraWinToolbars.ToolbarStyle.OfficeXP)
            'Status bar
            Braretix.Shared.Runtime.CustomizablePropertyManager.AddPropertyValue(GetType(Braretix.Gpl.UI.Forms.TrendLogBaseForm), "StatusBarBackColor", Me.HeadBackColor)
            ' The gradient style is registered as the integer 1.
            Braretix.Shared.Runtime.CustomizablePropertyManager.AddPropertyValue(GetType(Braretix.Gpl.UI.Forms.TrendLogBaseForm), "StatusBarBackGradientStyle", 1)
            Braretix.Shared.Runtime.CustomizablePropertyManager.AddPropertyValue(GetType(Braretix.Gpl.UI.Forms.TrendLogBaseForm), "StatusBarForeColor", Color.White)
            'Header
            Braretix.Shared.Runtime.CustomizablePropertyManager.AddPropertyValue(GetType(Braretix.Gpl.UI.Forms.TrendLogBaseForm), "HeadBackColor", Me.HeadBackColor)
            Braretix.Shared.Runtime.CustomizablePropertyManager.AddPropertyValue(GetType(Braretix.Gpl.UI.Forms.TrendLogBaseForm), "HeadBackGradientStyle", 1)
            Braretix.Shared.Runtime.CustomizablePropertyManager.AddPropertyValue(GetType(Braretix.Gpl.UI.Forms.TrendLogBaseForm), "HeadForeColor", Color.White)

            'Pid Monitoring form
            Braretix.Shared.Runtime.CustomizablePropertyManager.AddPropertyValue(GetType(Braretix.Gpl.UI.UIPlatforms.PidMonitoringForm), "BackColor", Color.White)
            Braretix.Shared.Runtime.CustomizablePropertyManager.AddPropertyValue(GetType(Braretix.Gpl.UI.UIPlatforms.PidMonitoringForm), "GradientStyle", 1)
            Braretix.Shared.Runtime.CustomizablePropertyManager.AddPropertyValue(GetType(Braretix.Gpl.UI.UIPlatforms.PidMonitoringForm), "ForeColor", Color.Black)
            Braretix.Shared.Runtime.CustomizablePropertyManager.AddPropertyValue(GetType(Braretix.Gpl.UI.UIPlatforms.PidMonitoringForm), "WindowStyle", WindowStyle.Standard)

        End Sub

        ''' <summary>
        ''' Registers print preview images keyed by tool caption, including spaces.
        ''' </summary>
        Private Sub SetPrintPreviewImages()
            Dim previewType As Type = GetType(Infragistics.Win.Printing.UltraPrintPreviewDialog)
            ' Registered before the individual images.
            Braretix.Shared.Runtime.CustomizablePropertyManager.AddPropertyValue(previewType, "Images", True)

            ' Each caption key pairs with an application image whose name is usually different.
            Braretix.Shared.Runtime.CustomizablePropertyManager.AddPropertyValue(previewType, "Hand Tool", Me.GetApplicationImage("Hand"))
            Braretix.Shared.Runtime.CustomizablePropertyManager.AddPropertyValue(previewType, "Snapshot Tool", Me.GetApplicationImage("Snapshot"))
            Braretix.Shared.Runtime.CustomizablePropertyManager.AddPropertyValue(previewType, "Dynamic Zoom Tool", Me.GetApplicationImage("DynamicZoom"))
            Braretix.Shared.Runtime.CustomizablePropertyManager.AddPropertyValue(previewType, "Zoom Out Tool", Me.GetApplicationImage("ZoomOut"))
            Braretix.Shared.Runtime.CustomizablePropertyManager.AddPropertyValue(previewType, "Zoom In Tool", Me.GetApplicationImage("ZoomIn"))
            Braretix.Shared.Runtime.CustomizablePropertyManager.AddPropertyValue(previewType, "Print", Me.GetApplicationImage("Print"))
            Braretix.Shared.Runtime.CustomizablePropertyManager.AddPropertyValue(previewType, "Zoom In", Me.GetApplicationImage("ZoomInTool"))
            Braretix.Shared.Runtime.CustomizablePropertyManager.AddPropertyValue(previewType, "Zoom Out", Me.GetApplicationImage("ZoomOutTool"))
            Braretix.Shared.Runtime.CustomizablePropertyManager.AddPropertyValue(previewType, "Previous View", Me.GetApplicationImage("PreviousView"))
            Braretix.Shared.Runtime.CustomizablePropertyManager.AddPropertyValue(previewType, "Next View", Me.GetApplicationImage("NextView"))

            Braretix.Shared.Runtime.CustomizablePropertyManager.AddPropertyValue(previewType, "Zoom Out Tool", Me.GetApplicationImage("ZoomOut"))
            Braretix.Shared.Runtime.CustomizablePropertyManager.AddPropertyValue(previewType, "Zoom In Tool", Me.GetApplicationImage("ZoomIn"))
            Braretix.Shared.Runtime.CustomizablePropertyManager.AddPropertyValue(previewType, "First Page", Me.GetApplicationImage("FirstPage"))
            Braretix.Shared.Runtime.CustomizablePropertyManager.AddPropertyValue(previewType, "Last Page", Me.GetApplicationImage("LastPage"))
            Braretix.Shared.Runtime.CustomizablePropertyManager.AddPropertyValue(previewType, "Previous Page", Me.GetApplicationImage("PreviousPage"))
            Braretix.Shared.Runtime.CustomizablePropertyManager.AddPropertyValue(previewType, "Next Page", Me.GetApplicationImage("NextPage"))
            Braretix.Shared.Runtime.CustomizablePropertyManager.AddPropertyValue(previewType, "Margin Width", Me.GetApplicationImage("Margin"))
            Braretix.Shared.Runtime.CustomizablePropertyManager.AddPropertyValue(previewType, "Whole Page", Me.GetApplicationImage("WholePage"))
            Braretix.Shared.Runtime.CustomizablePropertyManager.AddPropertyValue(previewType, "Page Layout", Me.GetApplicationImage("PageLayout"))
            Braretix.Shared.Runtime.CustomizablePropertyManager.AddPropertyValue(previewType, "Page Width", Me.GetApplicationImage("PageWidth"))
            Braretix.Shared.Runtime.CustomizablePropertyManager.AddPropertyValue(previewType, "Continuous", Me.GetApplicationImage("Continuous"))
            Braretix.Shared.Runtime.CustomizablePropertyManager.AddPropertyValue(previewType, "Show Page Numbers", Me.GetApplicationImage("ShowPageNumbers"))
            Braretix.Shared.Runtime.CustomizablePropertyManager.AddPropertyValue(previewType, "Thumbnails", Me.GetApplicationImage("Thumbnail"))
        End Sub


        ''' <summary>
        ''' Gets the modified image (block foreColor changed) for the shapes into the code library.
        ''' </summary>
        Private Function GetBlockConvertedImage(ByVal source As Bitmap) As Drawing.Bitmap
            ' Recolors to BlockImageForeColor, which is always black, when the shape flag is on.
            If Me.ChangeBlockImageColorInShape Then
                Return Braretix.Shared.Tools.ImageTools.ConvertToColor(source, Me.BlockImageForeColor)
            End If
            ' With the flag off, the caller gets a clone and never the source bitmap itself.
            Return CType(source.Clone, Bitmap)
        End Function

#End Region

#Region "Set Components images"

        ''' <summary>
        ''' Gives the three status controls new LED images, refreshes them, then disposes the images
        ''' they used before. The same four bitmaps are shared by all three control types.
        ''' </summary>
        Private Sub SetLedImages()
            Dim ledImages As New Dictionary(Of String, Bitmap)
            Dim ledBackups As New List(Of Bitmap)
            ledImages.Add("Gray", GetMainImage("LedGraySmall"))
            ledImages.Add("Red", GetMainImage("LedRedSmall"))
            ledImages.Add("Green", GetMainImage("LedGreenSmall"))
            ledImages.Add("Yellow", GetMainImage("LedYellowSmall"))
            ' Each call collects the previous values for its type into ledBackups before
            ' overwriting them.
            Me.ChangeLedImage(GetType(UI.Controls.DebuggingStatus), ledImages, ledBackups)
            Me.ChangeLedImage(GetType(UI.Controls.DeviceConnectionStatus), ledImages, ledBackups)
            Me.ChangeLedImage(GetType(UI.Controls.ServerConnectionStatus), ledImages, ledBackups)

            ' These casts throw if the named panel holds a different control type.
            CType(Me.Application.StatusBar.Panels("DebuggingState").Control, UI.Controls.DebuggingStatus).UpdateImage()
            CType(Me.Application.StatusBar.Panels("ServerStatus").Control, UI.Controls.ServerConnectionStatus).UpdateImage()
            CType(Me.Application.StatusBar.Panels("DeviceStatus").Control, UI.Controls.DeviceConnectionStatus).UpdateImage()

            ' Disposal follows UpdateImage, so each control has switched to the new bitmaps before
            ' the old ones are released.
            Braretix.Shared.Runtime.CustomizablePropertyManager.DisposeImages(ledBackups.ToArray)
            ledBackups.Clear()
        End Sub

        ''' <summary>
        ''' For every key in images, saves the value currently registered for the owner type into
        ''' backup and registers the new one. Nothing is disposed here.
        ''' </summary>
        Private Sub ChangeLedImage(ByVal ownerType As Type, ByVal images As Dictionary(Of String, Bitmap), ByVal backup As List(Of Bitmap))

            For Each key As String In images.Keys
                ' A key with no registered value gives Nothing, which is not added to the backup
                ' list.
                Dim value As Bitmap = CType(Braretix.Shared.Runtime.CustomizablePropertyManager.GetPropertyValue(ownerType, key), Bitmap)
                If Not value Is Nothing Then backup.Add(value)
                ' Overwrites the key for this owner type with the shared bitmap.
                Braretix.Shared.Runtime.CustomizablePropertyManager.AddPropertyValue(ownerType, key, images(key))
            Next
        End Sub

#End Region
        ''' <summary>
        ''' Builds a dictionary of one application image and twelve block images. Looking them up
        ''' fills the image caches as a side effect.
        ''' </summary>
        Private Function GetUIPlatformImages() As Dictionary(Of String, Bitmap)

            Return New Dictionary(Of String, Bitmap) From
            {{"UpgradeFirmware", GetApplicationImage("UpgradeFirmware")},
            {"InternalVariableNumeric", GetBlockImage("InternalVariableNumeric")},
            {"InternalConstantNumeric", GetBlockImage("InternalConstantNumeric")},
            {"VariableBoolean", GetBlockImage("VariableBoolean")},
            {"VariableEnum", GetBlockImage("VariableEnum")},
            {"VariableNumeric", GetBlockImage("VariableNumeric")},
            {"GlobalConstantBoolean", GetBlockImage("GlobalConstantBoolean")},
            {"GlobalConstantEnum", GetBlockImage("GlobalConstantEnum")},
            {"GlobalConstantNumeric", GetBlockImage("GlobalConstantNumeric")},
            {"IsNull", GetBlockImage("IsNull")},
            {"AnalogValue", GetBlockImage("AnalogValue")},
            {"BinaryValue", GetBlockImage("BinaryValue")},
            {"MultiStateValue", GetBlockImage("MultiStateValue")}}
        End Function

        ''' <summary>
        ''' Reverse the actions set with the Execute function
        ''' </summary>
        Private Sub ReverseActions()

            ' Reset the styles to Office2003
            Try
                ' These four style changes share one Try, so a failure on one skips the later ones
                ' in this block.
                m_Application.ToolBars.Style = ToolbarStyle.Office2003
                m_Application.DockManager.WindowStyle = WindowStyle.Office2003
                m_Application.StatusBar.ViewStyle = Infragistics.Win.UltraWinStatusBar.ViewStyle.Office2003

                m_Application.MdiManager.ViewStyle = Infragistics.Win.UltraWinTabbedMdi.ViewStyle.Office2003

            Catch ex As Exception
                NLog.LogManager.GetLogger("GfxSkin").Debug(ex.ToString)
            End Try

            ' Each restore step has its own Try, so one failure does not prevent the next.
            Try
                Me.RestorePaneSettings(Me.Application.DockManager.DefaultPaneSettings)
            Catch ex As Exception
                NLog.LogManager.GetLogger("GfxSkin").Debug(ex.ToString)
            End Try

            ' RestoreWindowColors clears settings at every level before resetting the defaults.
            Try
                Me.RestoreWindowColors()
            Catch ex As Exception
                NLog.LogManager.GetLogger("GfxSkin").Debug(ex.ToString)
            End Try
            ' Runs last, after pane settings are cleared; the backup lookup may return Nothing, in
            ' which case no tab image changes.
            Try
                Me.RestoreDockAreas()
            Catch ex As Exception
                NLog.LogManager.GetLogger("GfxSkin").Debug(ex.ToString)
            End Try
        End Sub

#End Region

#Region "Main Form Events"
        ''' <summary>
        ''' Runs only while m_Main holds the main form, from construction or Register until
        ''' Unregister clears it. Maximised gives a 32-pixel status bar; any other state gives 23.
        ''' </summary>
        Private Sub m_Main_Resize(ByVal sender As Object, ByVal e As System.EventArgs) Handles m_Main.Resize
            ' Reads the state from Application.MainForm rather than from sender.
            If Me.Application.MainForm.WindowState = FormWindowState.Maximized Then
                Me.Application.StatusBar.Height = 32
            Else
                Me.Application.StatusBar.Height = 23
            End If
        End Sub

#End Region
    End Class
End Namespace
