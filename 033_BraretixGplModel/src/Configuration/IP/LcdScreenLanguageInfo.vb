' Holds one LCD screen language choice. The user picks a display name from the list that
' GetLanguagesDisplayNames builds from the installed language files. The constructor and
' OnPropertyChanged then look that name up and derive Name and the lower-case .xml LanguageFile
' from the file info. A name with no matching file is tolerated while editing and is rejected only
' when ValidateConfiguration runs.
Imports System.ComponentModel
Imports System.Runtime.Serialization
Imports Braretix.Gpl.Info.Odm
Imports Braretix.Gpl.Model.Configuration.Common
Imports Braretix.Shared.ObjectWrite.Xml
Imports Braretix.Shared.Properties


Namespace Configuration.IP

    ''' <summary>
    ''' LCD Setup Screen pages structure related classes.
    ''' </summary>
    <Serializable>
    <XmlElementName("Language")>
    <DisplayName("")>
    <ObjectXmlWriter(GetType(ComponentXmlWriter))>
    Public Class LcdScreenLanguageInfo
        Inherits [Shared].Properties.Component

#Region " Fields "
        ''' <summary>
        ''' Lcd Screen language file extension.
        ''' </summary>
        Private Const LcdScreenLanguageFileExtension As String = ".xml"

#End Region ' Fields 

#Region " Methods "

        ''' <summary>
        ''' DisplayName and LanguageFile must be registered here, because their getters fetch them
        ''' from Properties by these exact keys.
        ''' </summary>
        Protected Overrides Sub InitializeProperties()
            MyBase.InitializeProperties()
            AddProperty(New GenericProperty(Of String)(Me, "DisplayName"))
            AddProperty(New GenericProperty(Of String)(Me, "LanguageFile"))
        End Sub

#End Region ' Methods 

#Region " Overrides "

        Public Sub New()
            ' Nothing for the moment.
        End Sub

        Public Sub New(displayName As String, isDefault As Boolean)
            Me.DisplayName.FastSetValue(displayName)
            ' When no language file matches, Name and LanguageFile keep their current values, and
            ' ValidateConfiguration reports the problem later.
            Dim languageInfo As LcdScreenLanguageFileInfo = LcdScreenLanguageHelper.GetLcdScreenLanguageFileInfo(displayName)
            If Not languageInfo Is Nothing Then
                Name.FastSetValue(languageInfo.Name)
                ' The file name is the info's Name lower-cased plus .xml, so a name of French
                ' gives french.xml.
                LanguageFile.FastSetValue(String.Concat(languageInfo.Name.ToLowerInvariant(), LcdScreenLanguageFileExtension))
            End If
        End Sub

        Protected Sub New(info As SerializationInfo, context As StreamingContext)
            MyBase.New(info, context)
        End Sub

#End Region ' Overrides 

#Region " Methods "

        ''' <summary>
        ''' Validates the component's configuration information.
        ''' </summary>
        Public Sub ValidateConfiguration()
            ' Validate that the language information file exists.
            If LcdScreenLanguageHelper.GetLcdScreenLanguageFileInfo(DisplayName.Value) Is Nothing Then
                Throw New InvalidConfigurationException(String.Format("Language information file for '{0}' is not found, verify {1} installation.", DisplayName.Value, OdmInfo.ProductName))
            End If
        End Sub

        Protected Overrides Sub OnPropertyChanged(ByVal e As PropertyValueChangedEventArgs)

            MyBase.OnPropertyChanged(e)

            ' Only a change to DisplayName with a non-empty value triggers the lookup, so clearing
            ' it leaves Name and LanguageFile as they were.
            If e.Property Is DisplayName AndAlso Not String.IsNullOrEmpty(DisplayName.Value) Then
                Dim info = LcdScreenLanguageHelper.GetLcdScreenLanguageFileInfo(DisplayName.Value)
                'if the DisplayName is wrong and has no corresponding FileInfo, it will be validate during the configuration
                'No exception should time during editing
                If Not info Is Nothing Then
                    Name.Value = info.Name
                    LanguageFile.Value = String.Concat(info.Name.ToLowerInvariant(), LcdScreenLanguageFileExtension)
                End If
            End If
        End Sub

        Private Function GetLanguagesDisplayNames() As List(Of PropertyEnumMember)
            Dim list As New List(Of PropertyEnumMember)
            Dim index As Integer = 0

            ' Each member's value is its position in AllLanguageFiles, starting at 0, so the third
            ' file listed gets the value 2.
            For Each languageFileInfo As LcdScreenLanguageFileInfo In LcdScreenLanguageHelper.AllLanguageFiles
                list.Add(New PropertyEnumMember(index, languageFileInfo.DisplayName))
                index += 1
            Next

            ' Because the filter is an Action, it can only act by editing this same list, which is
            ' then returned.
            If Not LanguagesFilterDelegate Is Nothing Then
                LanguagesFilterDelegate.Invoke(list, Me)
            End If

            ' Return the resulting list.
            Return list
        End Function

#End Region ' Methods 

#Region " Properties "

        ''' <summary>
        ''' Name is kept out of the XML, and the language is written through DisplayName under the
        ''' element name Name.
        ''' </summary>
        <XmlVisible(False)>
        <DefaultValue("")>
        <Operational(False, PropertyOperationState.All)>
        Public Overrides ReadOnly Property Name As GenericProperty(Of String)
            Get
                Return MyBase.Name
            End Get
        End Property

        ''' <summary>
        ''' CustomEnumProvider names GetLanguagesDisplayNames as text, so renaming that method needs
        ''' the same change in this attribute.
        ''' </summary>
        <XmlElementName("Name")>
        <DisplayName("")>
        <CustomEnumProvider("GetLanguagesDisplayNames", False, True)>
        <BindableProperty(False)>
        Public ReadOnly Property DisplayName As GenericProperty(Of String)
            Get
                Return DirectCast(Properties("DisplayName"), GenericProperty(Of String))
            End Get
        End Property

        <Browsable(False)>
        <DefaultValue("")>
        Public ReadOnly Property LanguageFile As GenericProperty(Of String)
            Get
                Return DirectCast(Properties("LanguageFile"), GenericProperty(Of String))
            End Get
        End Property

        ''' <summary>
        ''' Gets or sets the delegate used to filter the possible languages.
        ''' </summary>
        Public Property LanguagesFilterDelegate As Action(Of List(Of PropertyEnumMember), LcdScreenLanguageInfo)

#End Region ' Properties 


    End Class

End Namespace
