Imports System.Windows.Forms
Imports System.ComponentModel
Imports System.Runtime.InteropServices
Imports System.IO
Imports System.Text.RegularExpressions
Imports System.Drawing.Design

Namespace Forms

    ''' <summary>
    ''' Defines a <see cref="Windows.Forms.HelpProvider" /> control that converts 
    ''' a Visual Basic module file (.bas) defining help context IDs into the appropriate 
    ''' type converter for Visual Studio.
    ''' </summary>
    ''' <remarks>
    ''' See  http://www.developerfusion.com/article/6119/how-to-override-helpprovider/ 
    ''' for information on using the HTMLHELP Windows API functions to show help using context ID 
    ''' instead of relying exclusively on the <see cref="Windows.Forms.Help" /> class.
    ''' </remarks>    
    <ProvideProperty("ContextId", GetType(Control))> _
    Public Class HelpProvider
        Inherits System.Windows.Forms.HelpProvider

        ''' <summary>
        ''' Command value passed as uCommand to HtmlHelp: 15 opens the topic mapped to the context
        ''' number given in dwData.
        ''' </summary>
        Private Const HH_HELP_CONTEXT As Integer = 15
        Private Const HH_HELP_TOPIC As Integer = 0


        ''' <summary>
        ''' Binds to the ANSI entry point. Every call in this class passes 0 as the caller window,
        ''' so the help window has no owner form.
        ''' </summary>
        Private Declare Function HtmlHelp Lib "hhctrl.ocx" _
           Alias "HtmlHelpA" _
          (ByVal hwndCaller As Integer, _
           ByVal pszFile As String, _
           ByVal uCommand As Integer, _
           ByVal dwData As Integer) As Integer

        Sub New()
            ' Starts as an empty string rather than Nothing, so the value matches DefaultValue("")
            ' and the designer does not serialize it until a file is chosen.
            m_ContextIdFileName = String.Empty
        End Sub

#Region " Help using ContextId "
        Private m_ShowHelpOnHelpButtonClicked As Boolean

        <Description("Determines if Help should be displayed as soon as the Help button is clicked using ContextID.")> _
        <DefaultValue(False)> _
        Public Property ShowHelpOnHelpButtonClicked() As Boolean
            Get
                Return m_ShowHelpOnHelpButtonClicked
            End Get
            Set(ByVal value As Boolean)
                m_ShowHelpOnHelpButtonClicked = value
            End Set
        End Property

        ''' <summary>
        ''' Gets or sets the file to use.  This file could be as simple as a .bas file (only with Const variables) 
        ''' to a fullblown HTML file with a translation between Const variables and Concepts.
        ''' </summary>
        ''' <remarks>At this time, we create a file with consts using an acrobat plugin (freepdf) in visual basic 
        ''' format.</remarks>
        <DefaultValue("")> _
        <Description("The Help context ID file that will be used to load values. It is only used by the ContextId control.")> _
        <DesignOnly(True)> _
        <Editor(GetType(HelpProviderFileNameEditor), GetType(UITypeEditor))> _
        Public Property ContextIdFileName() As String
            Get
                Return m_ContextIdFileName
            End Get
            Set(ByVal value As String)
                m_ContextIdFileName = value
            End Set
        End Property

        Private m_ContextIdFileName As String

        ''' <summary>
        ''' Attached to Form.HelpButtonClicked. When the flag is set, Cancel keeps the form out of
        ''' the question-mark help mode and opens the topic straight away.
        ''' </summary>
        Private Sub ShowHelpHandler(ByVal sender As Object, ByVal e As System.ComponentModel.CancelEventArgs)
            If Me.ShowHelpOnHelpButtonClicked Then
                e.Cancel = True
                ShowHelpUsingApi(Me.HelpNamespace, Me.GetContextId(sender))
            End If
        End Sub

        ''' <summary>
        ''' Attached to HelpRequested (F1 or a help-mode click). It always opens help, whatever
        ''' ShowHelpOnHelpButtonClicked says.
        ''' </summary>
        Private Sub ShowHelpHandler2(ByVal sender As Object, ByVal hlpevent As System.Windows.Forms.HelpEventArgs)
            ShowHelpUsingApi(Me.HelpNamespace, Me.GetContextId(sender))
        End Sub
        ''' <summary>
        ''' Uses the Visual Studio APIs to show help based on a context id.
        ''' </summary>
        ''' <param name="helpNamespace">The name of the compiled HTML file</param>
        ''' <param name="helpKeyword">the context ID</param>
        ''' <remarks></remarks>
        Public Shared Sub ShowHelpUsingAPI(ByVal helpNamespace As String, ByVal helpKeyword As Integer)
            ' Context 0 means no id; it is also the fallback from GetContextId. The file is opened
            ' with command 0 instead of a context lookup.
            If helpKeyword = 0 Then
                HtmlHelp(0, helpNamespace, 0, helpKeyword)
            Else
                HtmlHelp(0, helpNamespace, HH_HELP_CONTEXT, helpKeyword)
            End If
        End Sub
        ''' <summary>
        ''' Determines wether to show help for the given control in the given namespace.
        ''' We only link to forms and we create a handler for all the form help buttons.
        ''' </summary>
        ''' <param name="ctl">The control.  Should be a form.</param>
        ''' <param name="value">When True, it links the form with ShowHelpHandler</param>
        ''' <remarks></remarks>
        Public Overrides Sub SetShowHelp(ByVal ctl As System.Windows.Forms.Control, ByVal value As Boolean)
            ' Only forms are handled, and the base SetShowHelp is never called. A value of False
            ' removes the handlers, and a call with True leaves exactly one pair attached.
            If TypeOf (ctl) Is Form Then
                RemoveHandler ctl.FindForm().HelpButtonClicked, AddressOf Me.ShowHelpHandler
                RemoveHandler ctl.HelpRequested, AddressOf ShowHelpHandler2
                If value Then
                    AddHandler ctl.FindForm().HelpButtonClicked, AddressOf Me.ShowHelpHandler
                    AddHandler ctl.HelpRequested, AddressOf ShowHelpHandler2
                End If
            End If
        End Sub


        ''' <summary>
        ''' Gets whether to show help for the given control in the new mechanism.
        ''' We only provide for forms.
        ''' </summary>
        ''' <param name="ctl">The control.</param>
        ''' <returns>Wether the control should show help using the new mechanism.</returns>
        ''' <remarks></remarks>
        Public Overrides Function GetShowHelp(ByVal ctl As System.Windows.Forms.Control) As Boolean
            Return MyBase.GetShowHelp(ctl)
        End Function

        ''' <summary>
        ''' Sets the context ID.
        ''' </summary>
        ''' <param name="ctl">The control whose context Id to set.</param>
        ''' <param name="value">The context Id.</param>
        ''' <remarks></remarks>
        Public Sub SetContextId(ByVal ctl As System.Windows.Forms.Control, ByVal value As Integer)
            ' The number is stored as the base help keyword text, e.g. 1042 becomes "1042", and
            ' GetContextId parses it back.
            SetHelpKeyword(ctl, String.Format("{0}", value))
        End Sub

        ''' <summary>
        ''' Gets the Help context ID associated with this control.
        ''' </summary>
        ''' <param name="ctl">The control whose Context ID to find out.</param>
        ''' <returns>The context ID</returns>
        ''' <remarks>Do not specify 0 as a context ID as this is the 
        ''' defined ID for the default topic.</remarks>
        <DefaultValue(0)> _
        <RefreshProperties(RefreshProperties.All)> _
        <TypeConverter(GetType(HelpProviderConverter))> _
        <Description("Determines the Help context ID associated with this control.")> _
        <DesignerSerializationVisibility(DesignerSerializationVisibility.Hidden)> _
        Public Function GetContextId(ByVal ctl As System.Windows.Forms.Control) As Integer
            ' A missing or non-numeric keyword makes Parse throw, and the catch returns 0, the
            ' default-topic id.
            Dim intValue As Integer
            Try
                intValue = Integer.Parse(GetHelpKeyword(ctl))
            Catch ex As Exception
                intValue = 0
            End Try
            Return intValue
        End Function
        ''' <summary>
        ''' Returns the helpkeyword associated with a control.
        ''' 
        ''' This uses the underlying implementation on the HelpProvider
        ''' </summary>
        ''' <param name="ctl">The control whose keyword to find out.</param>
        ''' <returns>The underlying implementation's value.</returns>
        ''' <remarks></remarks>
        <RefreshProperties(RefreshProperties.All)> _
        Public Overrides Function GetHelpKeyword(ByVal ctl As System.Windows.Forms.Control) As String
            Return MyBase.GetHelpKeyword(ctl)
        End Function
#End Region

    End Class

    ''' <summary>
    ''' Design-time converter for the ContextId property. The dropdown holds the numbers from the
    ''' module file and shows them by their constant names.
    ''' </summary>
    Public Class HelpProviderConverter
        Inherits TypeConverter

        Public Overrides Function GetStandardValuesSupported(ByVal context As System.ComponentModel.ITypeDescriptorContext) As Boolean
            Return True
        End Function
        Private m_ContextKeys As List(Of Integer)
        Private m_ContextValues As Dictionary(Of String, Integer)
        Public Overrides Function GetStandardValues(ByVal context As System.ComponentModel.ITypeDescriptorContext) As System.ComponentModel.TypeConverter.StandardValuesCollection
            ' Loads only once per converter instance, and only when a designer context exists. A
            ' failed read leaves the lists empty, and they are not retried.
            If context IsNot Nothing AndAlso m_ContextKeys Is Nothing AndAlso m_ContextValues Is Nothing Then
                m_ContextKeys = New List(Of Integer)
                m_ContextValues = New Dictionary(Of String, Integer)
                ' ContextId is an extender property, so the providing HelpProvider is found
                ' through ExtenderProvidedPropertyAttribute.
                Dim att As ExtenderProvidedPropertyAttribute = CType(context.PropertyDescriptor.Attributes(GetType(ExtenderProvidedPropertyAttribute)), ExtenderProvidedPropertyAttribute)
                Try
                    Dim help_provider As HelpProvider = CType(att.Provider, HelpProvider)
                    Dim ContextIdFileName As String = help_provider.ContextIdFileName
                    Dim ContextIdFileContent As String = File.ReadAllText(ContextIdFileName)
                    ' Example: "Public Const IDH_MAIN = 1042" gives the name IDH_MAIN and the id
                    ' 1042. Only decimal digits are matched.
                    Dim matches As MatchCollection = Regex.Matches(ContextIdFileContent, "Const\s*(?<ContextName>\w+)\s*\=\s*(?<ContextId>\d+)", Text.RegularExpressions.RegexOptions.Multiline)
                    For Each match As Match In matches
                        ' The matched text is converted to Integer implicitly. A repeated name
                        ' makes the dictionary Add throw after its number is already in the key
                        ' list. The empty Catch then stops reading and keeps what was read so far.
                        Me.m_ContextKeys.Add(match.Groups("ContextId").Value)
                        Me.m_ContextValues.Add(match.Groups("ContextName").Value, match.Groups("ContextId").Value)
                    Next
                Catch ex As Exception

                End Try
            End If
            Return New TypeConverter.StandardValuesCollection(m_ContextKeys)

        End Function

        Public Overrides Function CanConvertFrom(ByVal context As System.ComponentModel.ITypeDescriptorContext, ByVal sourceType As System.Type) As Boolean
            If sourceType Is GetType(String) Then
                Return True
            End If
            Return MyBase.CanConvertFrom(context, sourceType)
        End Function

        Public Overrides Function ConvertFrom(ByVal context As System.ComponentModel.ITypeDescriptorContext, ByVal culture As System.Globalization.CultureInfo, ByVal value As Object) As Object
            If TypeOf (value) Is String Then
                Try
                    ' Only constant names are keys. Typed digits, an unknown name, or a lookup
                    ' before the file was loaded all give 0.
                    Return m_ContextValues(value)
                Catch ex As Exception
                    Return 0
                End Try
            End If
            Return MyBase.ConvertFrom(context, culture, value)
        End Function

        Public Overrides Function CanConvertTo(ByVal context As System.ComponentModel.ITypeDescriptorContext, ByVal destinationType As System.Type) As Boolean
            If destinationType Is GetType(String) Then
                Return True
            End If
            Return MyBase.CanConvertTo(context, destinationType)
        End Function

        Public Overrides Function ConvertTo(ByVal context As System.ComponentModel.ITypeDescriptorContext, ByVal culture As System.Globalization.CultureInfo, ByVal value As Object, ByVal destinationType As System.Type) As Object
            Dim valueNumber As Integer
            ' When several names share a number, the first one found wins. If nothing matches, the
            ' base converter returns the number as text.
            If destinationType Is GetType(String) AndAlso m_ContextValues IsNot Nothing AndAlso Integer.TryParse(value, valueNumber) Then
                For Each item As KeyValuePair(Of String, Integer) In m_ContextValues
                    If item.Value = value Then
                        Return item.Key
                    End If
                Next
            End If
            Return MyBase.ConvertTo(context, culture, value, destinationType)
        End Function

    End Class

    ''' <summary>
    ''' This class only serves for a specific behavior in the Windows Forms Designer. 
    ''' It overrides a method to specify a default filter for the file.
    ''' </summary>
    ''' <remarks></remarks>
    Public Class HelpProviderFileNameEditor
        Inherits System.Windows.Forms.Design.FileNameEditor

        Protected Overrides Sub InitializeDialog(ByVal openFileDialog As System.Windows.Forms.OpenFileDialog)
            MyBase.InitializeDialog(openFileDialog)
            ' Set after the base call so that it replaces the base dialog's filter.
            openFileDialog.Filter = "VisualBasic Modules (*.bas)|*.bas"
        End Sub

    End Class
End Namespace
