' Holds the customizable settings of an LCD screen: main and about page text lines, the about
' image with its padding and display style, role passwords with their enable flags, favorite
' groups and language choices. Every value lives in a field marked NonSerialized and is persisted
' only through the GetObjectData/SetObjectData pair under explicit keys, with the image stored as
' PNG bytes. The Get* and To* methods turn the settings into output: style- and color-coded text,
' RLE-encoded image data whose size depends on the display style, and two XML documents, one for
' the page settings and one for favorites security. Clone makes a deep copy, and IsDifferent
' compares two holders and stops at the first difference.
Imports System.Drawing.Imaging
Imports System.IO
Imports System.Runtime.Serialization
Imports System.Text
Imports System.Xml
Imports Braretix.Gpl.Info.Odm
Imports Braretix.Gpl.Model.Configuration.Common
Imports Braretix.Shared.Runtime
Imports Braretix.Shared.Serialization
Imports Braretix.Shared.Serialization.Xml
Imports Braretix.Shared.Tools

Namespace Configuration.Common
<Serializable()> _
Public Class LcdScreenCustomizableConfigHolder
    Inherits SerializableObject
    Implements ICloneable

#Region "Constants"

    ''' <summary>
    ''' Marker that GetManagerPassword, GetOperatorPassword and GetGuestPassword return in place of
    ''' the stored password when that role's password is turned off.
    ''' </summary>
    Public Const InvalidCharacter As String = "¤"

#End Region ' Constants

#Region "Fields - Non Serialized"

    ''' <summary>
    ''' These fields carry NonSerialized, so default field serialization skips them; each one is
    ''' written and read by hand in GetObjectData and SetObjectData, and a new field must be added
    ''' to both to survive a save and load.
    ''' </summary>
    <NonSerialized> Private m_MainPageStrings As New List(Of LcdScreenTextLineInfo)
    <NonSerialized> Private m_AboutPageStrings As New List(Of LcdScreenTextLineInfo)
    ''' <summary>
    ''' This initializer is ImageAndText, but the public constructor switches a new instance to
    ''' ImageOnly.
    ''' </summary>
    <NonSerialized> Private m_AboutPageDisplayStyle As LcdScreenAboutPageDisplayStyle = LcdScreenAboutPageDisplayStyle.ImageAndText
    <NonSerialized> Private m_AboutPageImage As Bitmap
    <NonSerialized> Private m_AboutPageImagePadding As Integer

    ''' <summary>
    ''' Only GetFavoritesGroupsSecurityXml reads this flag, where it gates the administrator entry.
    ''' The per-role flags below gate the manager, operator and guest passwords independently of it.
    ''' </summary>
    <NonSerialized> Private m_UsePasswords As Boolean
    <NonSerialized> Private m_UseManagerPassword As Boolean
    <NonSerialized> Private m_UseOperatorPassword As Boolean
    <NonSerialized> Private m_UseGuestPassword As Boolean
    <NonSerialized> Private m_AdministratorPassword As String
    <NonSerialized> Private m_ManagerPassword As String
    <NonSerialized> Private m_OperatorPassword As String
    <NonSerialized> Private m_GuestPassword As String

    <NonSerialized> Private m_FavoriteGroups As New List(Of LcdScreenFavoriteGroupInfo)

    ''' <summary>
    ''' Both built-in languages start enabled, so a holder that is never loaded or changed reports
    ''' English and French as active.
    ''' </summary>
    <NonSerialized> Private m_UseBuiltInEnglish As Boolean = True
    <NonSerialized> Private m_UseBuiltInFrench As Boolean = True
    <NonSerialized> Private m_UseOptionalLanguage As Boolean
    <NonSerialized> Private m_OptionalLanguageFileKey As String
    ''' <summary>
    ''' Defaults to 0. SetObjectData reads it through the tolerant helper, so data without the key
    ''' can still load.
    ''' </summary>
    <NonSerialized> Private m_DefaultLanguageId As Integer

#End Region ' Fields - Non Serialized

#Region "Properties"

    ''' <summary>
    ''' Seeds AboutPageImage in the public constructor, so each new holder starts with the
    ''' OdmInfo.CompanyLogo image.
    ''' </summary>
    Public Shared ReadOnly Property DefaultAboutImage() As Bitmap
        Get
            Return OdmInfo.CompanyLogo
        End Get
    End Property

    ''' <summary>
    ''' The setter replaces the list reference without copying it, so the caller and this holder
    ''' then share one list. Clone is the way to get an independent copy.
    ''' </summary>
    Public Property MainPageStrings() As List(Of LcdScreenTextLineInfo)
        Set(ByVal value As List(Of LcdScreenTextLineInfo))
            m_MainPageStrings = value
        End Set
        Get
            Return m_MainPageStrings
        End Get
    End Property

    Public Property AboutPageStrings() As List(Of LcdScreenTextLineInfo)
        Set(ByVal value As List(Of LcdScreenTextLineInfo))
            m_AboutPageStrings = value
        End Set
        Get
            Return m_AboutPageStrings
        End Get
    End Property

    Public Property AboutPageImage() As Bitmap
        Set(ByVal value As Bitmap)
            m_AboutPageImage = value
        End Set
        Get
            Return m_AboutPageImage
        End Get
    End Property

    Public Property AboutPageImagePadding() As Integer
        Set(ByVal value As Integer)
            m_AboutPageImagePadding = value
        End Set
        Get
            Return m_AboutPageImagePadding
        End Get
    End Property

    Public Property AboutPageDisplayStyle() As LcdScreenAboutPageDisplayStyle
        Set(ByVal value As LcdScreenAboutPageDisplayStyle)
            m_AboutPageDisplayStyle = value
        End Set
        Get
            Return m_AboutPageDisplayStyle
        End Get
    End Property


    Public Property UsePasswords() As Boolean
        Set(ByVal value As Boolean)
            m_UsePasswords = value
        End Set
        Get
            Return m_UsePasswords
        End Get
    End Property


    Public Property UseManagerPassword() As Boolean
        Set(ByVal value As Boolean)
            m_UseManagerPassword = value
        End Set
        Get
            Return m_UseManagerPassword
        End Get
    End Property

    Public Property UseOperatorPassword() As Boolean
        Set(ByVal value As Boolean)
            m_UseOperatorPassword = value
        End Set
        Get
            Return m_UseOperatorPassword
        End Get
    End Property

    Public Property UseGuestPassword() As Boolean
        Set(ByVal value As Boolean)
            m_UseGuestPassword = value
        End Set
        Get
            Return m_UseGuestPassword
        End Get
    End Property

    Public Property AdministratorPassword() As String
        Set(ByVal value As String)
            m_AdministratorPassword = value
        End Set
        Get
            Return m_AdministratorPassword
        End Get
    End Property

    Public Property ManagerPassword() As String
        Set(ByVal value As String)
            m_ManagerPassword = value
        End Set
        Get
            Return m_ManagerPassword
        End Get
    End Property

    Public Property OperatorPassword() As String
        Set(ByVal value As String)
            m_OperatorPassword = value
        End Set
        Get
            Return m_OperatorPassword
        End Get
    End Property

    Public Property GuestPassword() As String
        Set(ByVal value As String)
            m_GuestPassword = value
        End Set
        Get
            Return m_GuestPassword
        End Get
    End Property

    Public Property FavoriteGroups() As List(Of LcdScreenFavoriteGroupInfo)
        Set(ByVal value As List(Of LcdScreenFavoriteGroupInfo))
            m_FavoriteGroups = value
        End Set
        Get
            Return m_FavoriteGroups
        End Get
    End Property

    Public Property UseBuiltInEnglish() As Boolean
        Set(ByVal value As Boolean)
            m_UseBuiltInEnglish = value
        End Set
        Get
            Return m_UseBuiltInEnglish
        End Get
    End Property

    Public Property UseBuiltInFrench() As Boolean
        Set(ByVal value As Boolean)
            m_UseBuiltInFrench = value
        End Set
        Get
            Return m_UseBuiltInFrench
        End Get
    End Property

    Public Property UseOptionalLanguage() As Boolean
        Set(ByVal value As Boolean)
            m_UseOptionalLanguage = value
        End Set
        Get
            Return m_UseOptionalLanguage
        End Get
    End Property

    Public Property OptionalLanguageFileKey() As String
        Set(ByVal value As String)
            m_OptionalLanguageFileKey = value
        End Set
        Get
            Return m_OptionalLanguageFileKey
        End Get
    End Property

    Public Property DefaultLanguageId() As Integer
        Set(ByVal value As Integer)
            m_DefaultLanguageId = value
        End Set
        Get
            Return m_DefaultLanguageId
        End Get
    End Property

#End Region ' Properties

#Region "Construction"

    ''' <summary>
    ''' Seeds a fresh holder with one "Black" main line holding OdmInfo.CompanyName, the default
    ''' about image and the ImageOnly style. Clone relies on this constructor and then clears these
    ''' defaults before copying.
    ''' </summary>
    Public Sub New()
        MainPageStrings.Add(New LcdScreenTextLineInfo(OdmInfo.CompanyName, "Black", False))
        AboutPageImage = DefaultAboutImage
        Me.AboutPageDisplayStyle = LcdScreenAboutPageDisplayStyle.ImageOnly
    End Sub

    ' Deserialization constructor
    Protected Sub New(ByVal info As SerializationInfo, ByVal context As StreamingContext)
        ' Unlike the public constructor, this one adds no default line or image, so all content
        ' must come from the serialized data.
        MyBase.New(info, context)
    End Sub

#Region "Serialization"

#Region "GetObjectData"

    ' GetObjectData
    Protected Overrides Sub GetObjectData(ByVal info As SerializationInfo, ByVal context As StreamingContext)
        ' The base class writes its own data first; the keys below must stay identical to those
        ' read in SetObjectData, including the shortened ones such as "AdminPassword",
        ' "UseEnglish" and "UseFrench".
        MyBase.GetObjectData(info, context)

        ' Save strings
        info.AddValue("MainPageStrings", Me.MainPageStrings)
        info.AddValue("AboutPageStrings", Me.AboutPageStrings)

        ' Save Image
        If AboutPageImage Is Nothing = False Then
            Using s As New MemoryStream
                ' Drawing the image into a new Bitmap and saving that copy as PNG makes the stored
                ' bytes PNG whatever the source image's format was.
                Using clone As New Bitmap(AboutPageImage)
                    clone.Save(s, ImageFormat.Png)

                    info.AddValue("AboutPageImage", New OuterableObject("Config\Common\LcdAboutImage.png", s.ToArray))
                End Using
            End Using
        Else
            ' A missing image is stored as an empty byte array under the same path, and
            ' SetObjectData treats a zero-length array as "no image", so a null image stays null
            ' after a round trip.
            info.AddValue("AboutPageImage", New OuterableObject("Config\Common\LcdAboutImage.png", New Byte() {}))
        End If
        info.AddValue("AboutPageImagePadding", Me.AboutPageImagePadding)
        ' The enum is stored as its integer value, and SetObjectData reads it back as an Integer
        ' and casts it to the enum.
        info.AddValue("AboutPageDisplayStyle", CInt(Me.AboutPageDisplayStyle))

        ' Save Password preferences
        info.AddValue("UsePasswords", Me.UsePasswords)
        info.AddValue("UseManagerPassword", Me.UseManagerPassword)
        info.AddValue("UseOperatorPassword", Me.UseOperatorPassword)
        info.AddValue("UseGuestPassword", Me.UseGuestPassword)

        ' Save passwords
        info.AddValue("AdminPassword", Me.AdministratorPassword)
        info.AddValue("ManagerPassword", Me.ManagerPassword)
        info.AddValue("OperatorPassword", Me.OperatorPassword)
        info.AddValue("GuestPassword", Me.GuestPassword)

        info.AddValue("FavoriteGroups", Me.FavoriteGroups)

        info.AddValue("UseEnglish", Me.UseBuiltInEnglish)
        info.AddValue("UseFrench", Me.UseBuiltInFrench)
        info.AddValue("UseOptionalLanguage", Me.UseOptionalLanguage)
        info.AddValue("OptionalLanguageFileKey", Me.OptionalLanguageFileKey)
        info.AddValue("DefaultLanguageId", Me.DefaultLanguageId)

    End Sub

    ''' <summary>
    ''' Each key read with info.GetValue must be present, or the read throws. Keys read through
    ''' SerializationTools.TryGetElementInSerializationInfo are the ones the code treats as
    ''' optional.
    ''' </summary>
    Protected Overloads Overrides Sub SetObjectData(ByVal info As SerializationInfo)
        MyBase.SetObjectData(info)

        ' Load strings
        Me.MainPageStrings = CType(info.GetValue("MainPageStrings", GetType(List(Of LcdScreenTextLineInfo))), List(Of LcdScreenTextLineInfo))
        Me.AboutPageStrings = CType(info.GetValue("AboutPageStrings", GetType(List(Of LcdScreenTextLineInfo))), List(Of LcdScreenTextLineInfo))
        ' The display style is restored before the image. This order does not matter here, because
        ' the image decode below does not depend on the style.
        Me.AboutPageDisplayStyle = CType(info.GetValue("AboutPageDisplayStyle", GetType(Integer)), LcdScreenAboutPageDisplayStyle)

        ' Load Image data
        ' Backward compatibility
        SerializationTools.TryGetElementInSerializationInfo(info, "AboutPageImagePadding", Me.m_AboutPageImagePadding)

        Using imgStream As New MemoryStream()
            Dim imgByteArray As Byte() = Nothing
            ' The value written as an OuterableObject is requested here as a byte array.
            SerializationTools.TryGetElementInSerializationInfo(info, "AboutPageImage", imgByteArray)
            ' A null or empty array skips decoding and leaves m_AboutPageImage as it was, which
            ' matches the empty array that GetObjectData writes when there is no image.
            If imgByteArray IsNot Nothing AndAlso imgByteArray.Length > 0 Then
                imgStream.Write(imgByteArray, 0, imgByteArray.Length)
                ' Rewinding is required, because Write leaves the position at the end and
                ' FromStream would otherwise start reading past the data.
                imgStream.Position = 0
                Try
                    Using img As Image = Image.FromStream(imgStream)
                        ' Copying into a new Bitmap detaches the result from imgStream. GDI+
                        ' images created by FromStream need their stream to stay open, and this
                        ' stream is disposed right after.
                        m_AboutPageImage = New Bitmap(img)
                    End Using
                Catch ex As Exception
                    ' Bad image bytes do not stop the load: a warning is logged, the image stays
                    ' unset and the remaining keys are still read.
                    ErrorManager.LogMessage("Unable to load the LCD about image from the project. The data is invalid.", _
                                                      "LCD Image File Loading Error", MessageSeverity.Warning)
                End Try
            End If
        End Using

        Me.UsePasswords = CType(info.GetValue("UsePasswords", GetType(Boolean)), Boolean)
        Me.UseManagerPassword = CType(info.GetValue("UseManagerPassword", GetType(Boolean)), Boolean)
        Me.UseOperatorPassword = CType(info.GetValue("UseOperatorPassword", GetType(Boolean)), Boolean)
        Me.UseGuestPassword = CType(info.GetValue("UseGuestPassword", GetType(Boolean)), Boolean)

        ' Load passwords
        Me.AdministratorPassword = CType(info.GetValue("AdminPassword", GetType(String)), String)
        Me.ManagerPassword = CType(info.GetValue("ManagerPassword", GetType(String)), String)
        Me.OperatorPassword = CType(info.GetValue("OperatorPassword", GetType(String)), String)
        Me.GuestPassword = CType(info.GetValue("GuestPassword", GetType(String)), String)

        ' This form passes the current list as the fallback value, so if the key is missing the
        ' favorite groups keep the list set up by the field initializer.
        SerializationTools.TryGetElementInSerializationInfo(info, "FavoriteGroups", Me.m_FavoriteGroups, Me.m_FavoriteGroups)

        Me.UseBuiltInEnglish = CType(info.GetValue("UseEnglish", GetType(Boolean)), Boolean)
        Me.UseBuiltInFrench = CType(info.GetValue("UseFrench", GetType(Boolean)), Boolean)
        Me.UseOptionalLanguage = CType(info.GetValue("UseOptionalLanguage", GetType(Boolean)), Boolean)
        SerializationTools.TryGetElementInSerializationInfo(info, "OptionalLanguageFileKey", Me.m_OptionalLanguageFileKey)
        SerializationTools.TryGetElementInSerializationInfo(info, "DefaultLanguageId", Me.m_DefaultLanguageId)

    End Sub

#End Region ' GetObjectData

#End Region ' Serialization

#End Region ' Construction

#Region "Methods"

    ''' <summary>
    ''' Returns the stored manager password only when UseManagerPassword is set; otherwise it
    ''' returns InvalidCharacter, even if a password is stored. GetOperatorPassword and
    ''' GetGuestPassword follow the same rule for their roles.
    ''' </summary>
    Public Function GetManagerPassword() As String
        If UseManagerPassword Then
            Return ManagerPassword
        Else
            Return InvalidCharacter
        End If
    End Function


    Public Function GetOperatorPassword() As String
        If UseOperatorPassword Then
            Return OperatorPassword
        Else
            Return InvalidCharacter
        End If
    End Function


    Public Function GetGuestPassword() As String
        If UseGuestPassword Then
            Return GuestPassword
        Else
            Return InvalidCharacter
        End If
    End Function

    ''' <summary>
    ''' ImageOnly returns an empty string. Any other style builds one entry per about line, made of
    ''' the style code, the color code and the text, joined by NewLine with no trailing newline. For
    ''' example, two lines "A" and "B" give codes+"A", NewLine, codes+"B". An empty list also gives
    ''' String.Empty.
    ''' </summary>
    Public Function GetFormattedAboutString() As String
        If Me.AboutPageDisplayStyle = LcdScreenAboutPageDisplayStyle.ImageOnly Then
            Return String.Empty
        Else
            Dim formattedString As String = String.Empty
            For i As Integer = 0 To (Me.AboutPageStrings.Count - 1)
                Dim stringInfo As LcdScreenTextLineInfo = Me.AboutPageStrings(i)
                formattedString &= stringInfo.GetStyleCode() & stringInfo.GetColorCode() & stringInfo.Text
                If i < Me.AboutPageStrings.Count - 1 Then
                    formattedString &= Environment.NewLine
                End If
            Next
            Return formattedString
        End If
    End Function

    ''' <summary>
    ''' Works like GetFormattedAboutString but ignores the display style, so the main page text is
    ''' always produced.
    ''' </summary>
    Public Function GetFormattedMainString() As String
        Dim formattedString As String = String.Empty
        For i As Integer = 0 To (MainPageStrings.Count - 1)
            Dim stringInfo As LcdScreenTextLineInfo = MainPageStrings(i)
            formattedString &= stringInfo.GetStyleCode() & stringInfo.GetColorCode() & stringInfo.Text
            If i < Me.MainPageStrings.Count - 1 Then
                formattedString &= Environment.NewLine
            End If
        Next
        Return formattedString
    End Function

    ''' <summary>
    ''' Returns one formatted string per favorite group, in list order. An empty FavoriteGroups list
    ''' gives an empty list, not Nothing.
    ''' </summary>
    Public Function GetFormattedFavoriteStrings() As List(Of String)
        Dim favorites As New List(Of String)
        For Each group As LcdScreenFavoriteGroupInfo In Me.FavoriteGroups
            favorites.Add(group.GetFormattedFavoriteString)
        Next
        Return favorites
    End Function


    ''' <summary>
    ''' TextOnly sends Nothing to the encoder instead of the image. ImageOnly targets 400x180, and
    ''' every other style, including TextOnly, targets 200x180. The encoder is disposed when the
    ''' Using block ends, after the encoded bytes have been returned.
    ''' </summary>
    Public Function GetAboutPageImageBinaryData() As Byte()
        Dim aboutImage As Image = Me.AboutPageImage
        If AboutPageDisplayStyle = LcdScreenAboutPageDisplayStyle.TextOnly Then
            aboutImage = Nothing
        End If

        Using enc As New LcdImageEncoder(CType(aboutImage, Bitmap))
            enc.ImagePadding = Me.AboutPageImagePadding
            If Me.AboutPageDisplayStyle = LcdScreenAboutPageDisplayStyle.ImageOnly Then
                enc.TargetImageSize = New Size(400, 180)
            Else
                enc.TargetImageSize = New Size(200, 180)
            End If

            Return enc.GetRleEncodedImageData
        End Using
    End Function

    Public Function GetOptionalLanguageFileStrings(ByVal manager As LcdScreenConfigurationManager) As Dictionary(Of Integer, List(Of String))
        ' The manager argument supplies the language filters, so it must not be Nothing.
        Return LcdScreenLanguageHelper.GetLanguageFileStrings(Me.OptionalLanguageFileKey, manager.LanguageFilters())
    End Function

    Public Function GetOptionalLanguageFileDisplayName() As String
        Return LcdScreenLanguageHelper.GetLanguageFileDisplayName(Me.OptionalLanguageFileKey)
    End Function

    Private Function ICloneable_Clone() As Object Implements ICloneable.Clone
        Return Clone()
    End Function

    ''' <summary>
    ''' Makes a deep copy. Text lines and favorite groups are cloned one by one, and the bitmap is
    ''' cloned so the copy never shares the source's image object. Strings can be shared as they are
    ''' because they are immutable.
    ''' </summary>
    Public Function Clone() As LcdScreenCustomizableConfigHolder
        Dim lcdClone As New LcdScreenCustomizableConfigHolder()

        ' The constructor has already added the default company line and image. Clearing the lists
        ' here keeps that seed line from appearing in front of the copied lines. FavoriteGroups
        ' needs no clearing because it starts empty.
        lcdClone.MainPageStrings.Clear()
        lcdClone.AboutPageStrings.Clear()
        For Each line In Me.MainPageStrings
            lcdClone.MainPageStrings.Add(line.Clone)
        Next
        For Each line In Me.AboutPageStrings
            lcdClone.AboutPageStrings.Add(line.Clone)
        Next

        For Each fav As LcdScreenFavoriteGroupInfo In Me.FavoriteGroups
            lcdClone.FavoriteGroups.Add(fav.Clone)
        Next

        lcdClone.AboutPageDisplayStyle = Me.AboutPageDisplayStyle
        ' A null source image gives a null image in the copy. Without this check, the clone would
        ' keep the default logo from the constructor.
        lcdClone.AboutPageImage = CType(If(Me.AboutPageImage Is Nothing, Nothing, Me.AboutPageImage.Clone), Bitmap)
        lcdClone.AboutPageImagePadding = Me.AboutPageImagePadding
        lcdClone.AdministratorPassword = If(Me.AdministratorPassword Is Nothing, Nothing, Me.AdministratorPassword)
        lcdClone.DefaultLanguageId = Me.DefaultLanguageId
        lcdClone.GuestPassword = If(Me.GuestPassword Is Nothing, Nothing, Me.GuestPassword)
        lcdClone.ManagerPassword = If(Me.ManagerPassword Is Nothing, Nothing, Me.ManagerPassword)
        lcdClone.OperatorPassword = If(Me.OperatorPassword Is Nothing, Nothing, Me.OperatorPassword)
        lcdClone.UseBuiltInEnglish = Me.UseBuiltInEnglish
        lcdClone.UseBuiltInFrench = Me.UseBuiltInFrench
        lcdClone.UseGuestPassword = Me.UseGuestPassword
        lcdClone.UseManagerPassword = Me.UseManagerPassword
        lcdClone.UseOperatorPassword = Me.UseOperatorPassword
        lcdClone.UseOptionalLanguage = Me.UseOptionalLanguage
        lcdClone.UsePasswords = Me.UsePasswords
        lcdClone.OptionalLanguageFileKey = If(Me.OptionalLanguageFileKey Is Nothing, Nothing, Me.OptionalLanguageFileKey)

        Return lcdClone
    End Function

    ''' <summary>
    ''' Runs cheap scalar checks first, then null-tolerant string comparisons (two Nothing values
    ''' count as equal), then the collections, and last the image, which needs both bitmaps encoded.
    ''' It returns True at the first mismatch. The other argument must not be Nothing.
    ''' </summary>
    Public Function IsDifferent(ByVal other As LcdScreenCustomizableConfigHolder) As Boolean

        If Me.AboutPageImagePadding <> other.AboutPageImagePadding Then
            Return True
        End If

        If Me.AboutPageDisplayStyle <> other.AboutPageDisplayStyle Then
            Return True
        End If

        If Me.UsePasswords <> other.UsePasswords Then
            Return True
        End If

        If Me.UseManagerPassword <> other.UseManagerPassword Then
            Return True
        End If

        If Me.UseOperatorPassword <> other.UseOperatorPassword Then
            Return True
        End If

        If Me.UseGuestPassword <> other.UseGuestPassword Then
            Return True
        End If

        If Me.UseBuiltInEnglish <> other.UseBuiltInEnglish Then
            Return True
        End If

        If Me.UseBuiltInFrench <> other.UseBuiltInFrench Then
            Return True
        End If

        If Me.UseOptionalLanguage <> other.UseOptionalLanguage Then
            Return True
        End If

        If Me.DefaultLanguageId <> other.DefaultLanguageId Then
            Return True
        End If

        If Not String.Equals(Me.AdministratorPassword, other.AdministratorPassword) Then
            Return True
        End If

        If Not String.Equals(Me.ManagerPassword, other.ManagerPassword) Then
            Return True
        End If

        If Not String.Equals(Me.OperatorPassword, other.OperatorPassword) Then
            Return True
        End If

        If Not String.Equals(Me.GuestPassword, other.GuestPassword) Then
            Return True
        End If

        If Not String.Equals(Me.OptionalLanguageFileKey, other.OptionalLanguageFileKey) Then
            Return True
        End If

        ' Favorite groups are compared by position, so the same groups in a different order count
        ' as different.
        If IsDifferentFavoritesGroups(other.FavoriteGroups) Then
            Return True
        End If

        If IsDifferentLcdTextLines(Me.MainPageStrings, other.MainPageStrings) Then
            Return True
        End If

        If IsDifferentLcdTextLines(Me.AboutPageStrings, other.AboutPageStrings) Then
            Return True
        End If

        If IsDifferentImage(other.AboutPageImage) Then
            Return True
        End If

        Return False
    End Function

    ''' <summary>
    ''' Each pair is compared only through GetFormattedFavoriteString, so two groups with the same
    ''' formatted string count as equal.
    ''' </summary>
    Private Function IsDifferentFavoritesGroups(ByVal other As List(Of LcdScreenFavoriteGroupInfo)) As Boolean
        ' Collections of different sizes are different
        If Me.FavoriteGroups.Count <> other.Count Then Return True
        For i As Integer = 0 To Me.FavoriteGroups.Count - 1
            If Not String.Equals(Me.FavoriteGroups(i).GetFormattedFavoriteString, other(i).GetFormattedFavoriteString) Then Return True
        Next

        Return False
    End Function

    ''' <summary>
    ''' Equal counts are checked first, so second(i) is always in range. Lines are compared pairwise
    ''' in order using LcdScreenTextLineInfo.IsDifferent.
    ''' </summary>
    Private Function IsDifferentLcdTextLines(ByVal first As List(Of LcdScreenTextLineInfo), ByVal second As List(Of LcdScreenTextLineInfo)) As Boolean
        If first.Count <> second.Count Then Return True
        For i As Integer = 0 To first.Count - 1
            If first(i).IsDifferent(second(i)) Then Return True
        Next

        Return False
    End Function

    Private Function IsDifferentImage(ByVal other As Bitmap) As Boolean
        ' If exactly one image is Nothing, they differ. If both are Nothing, the next check is
        ' skipped and the method returns False.
        If (other Is Nothing) <> (Me.AboutPageImage Is Nothing) Then Return True
        If other Is Nothing = False AndAlso AboutPageImage Is Nothing = False Then
            Dim thisBytes() As Byte

            Using thisStream As New MemoryStream()
                ' Each bitmap is saved in its own RawFormat and the bytes are compared. Images
                ' with the same pixels but a different RawFormat, or different encoder output,
                ' therefore compare as different.
                Me.AboutPageImage.Save(thisStream, Me.AboutPageImage.RawFormat)
                thisBytes = thisStream.ToArray()
            End Using

            Dim otherBytes() As Byte
            Using otherStream As New MemoryStream()
                other.Save(otherStream, other.RawFormat)
                otherBytes = otherStream.ToArray()
            End Using

            If thisBytes.SequenceEqual(otherBytes) = False Then Return True
        End If

        Return False
    End Function

    Public Function ToXml() As String
        Dim ms = New StringBuilder
        ' Writes an indented document into a StringBuilder. The output therefore stays in memory
        ' as a string; no stream or file is involved.
        Using xmlStream As XmlWriter = XmlWriter.Create(ms, New XmlWriterSettings() With {.Indent = True, .Encoding = New UTF8Encoding()})
            xmlStream.WriteStartDocument()
            xmlStream.WriteStartElement("Root")

            xmlStream.WriteStartElement("MainPage")
            xmlStream.WriteStartElement("Strings")
            For Each line In MainPageStrings
                xmlStream.WriteStartElement("String")
                xmlStream.WriteAttributeString("bold", If(line.IsBold, "true", "false"))
                ' Spaces are removed from the color name, so a name such as "Dark Blue" is written
                ' as "DarkBlue".
                xmlStream.WriteAttributeString("colorName", line.ColorName.Replace(" ", ""))
                ' Convert.ToString with base 16 writes a negative ARGB value in two's complement.
                ' For example, opaque black, whose ToArgb is -16777216, becomes "ff000000", with
                ' no leading "#" and no zero padding for small values.
                xmlStream.WriteAttributeString("colorCode", Convert.ToString(line.GetColor().ToArgb(), 16))
                xmlStream.WriteString(line.Text)
                xmlStream.WriteEndElement()
            Next
            xmlStream.WriteEndElement()
            xmlStream.WriteEndElement()

            xmlStream.WriteStartElement("AboutPage")
            ' The style is written as its enum member name, not as the integer used in
            ' serialization.
            xmlStream.WriteAttributeString("displayStyle", Me.AboutPageDisplayStyle.ToString())
            xmlStream.WriteStartElement("Strings")
            For Each line In AboutPageStrings
                xmlStream.WriteStartElement("String")
                xmlStream.WriteAttributeString("bold", If(line.IsBold, "true", "false"))
                xmlStream.WriteAttributeString("colorName", line.ColorName.Replace(" ", ""))
                xmlStream.WriteAttributeString("colorCode", Convert.ToString(line.GetColor().ToArgb(), 16))
                xmlStream.WriteString(line.Text)
                xmlStream.WriteEndElement()
            Next
            xmlStream.WriteEndElement()
            xmlStream.WriteStartElement("Image")
            ' The image itself is not embedded here; only the same relative path used by
            ' GetObjectData and the padding are written.
            xmlStream.WriteAttributeString("path", "Config\Common\LcdAboutImage.png")
            xmlStream.WriteAttributeString("padding", CStr(AboutPageImagePadding))
            xmlStream.WriteEndElement()
            xmlStream.WriteEndElement()

            '  SECURITY
            xmlStream.WriteStartElement("Security")
            ' The administrator password is always written, whatever UsePasswords says, as Base64
            ' of its UTF-8 bytes. Nothing becomes "", and "abc" becomes "YWJj". The other roles
            ' below are written only when their Use flag is set.
            xmlStream.WriteAttributeString("adminPassword", Convert.ToBase64String(System.Text.Encoding.UTF8.GetBytes(If(AdministratorPassword Is Nothing, String.Empty, AdministratorPassword))))
            If UseManagerPassword Then
                xmlStream.WriteAttributeString("managerPassword", Convert.ToBase64String(System.Text.Encoding.UTF8.GetBytes(If(ManagerPassword Is Nothing, String.Empty, ManagerPassword))))
            End If
            If UseOperatorPassword Then
                xmlStream.WriteAttributeString("operatorPassword", Convert.ToBase64String(System.Text.Encoding.UTF8.GetBytes(If(OperatorPassword Is Nothing, String.Empty, OperatorPassword))))
            End If
            If UseGuestPassword Then
                xmlStream.WriteAttributeString("guestPassword", Convert.ToBase64String(System.Text.Encoding.UTF8.GetBytes(If(GuestPassword Is Nothing, String.Empty, GuestPassword))))
            End If
            xmlStream.WriteEndElement()
            ' SECURITY

            xmlStream.WriteEndElement()
            xmlStream.WriteEndDocument()
            ' Flushing makes sure all buffered output has reached the StringBuilder before it is
            ' read on the next line.
            xmlStream.Flush()

            Return ms.ToString()
        End Using
    End Function

    ''' <summary>
    ''' Builds an XML fragment with no XML declaration. The Users element holds one User for each
    ''' enabled role, and the Groups element holds one Group for each favorite group, in list order.
    ''' Passwords here are written as plain attribute values, not Base64-encoded as in ToXml.
    ''' </summary>
    Public Function GetFavoritesGroupsSecurityXml() As String

        Using xmlStream As New StringWriter()
            Using xmlTextWriter As New XmlTextWriter(xmlStream)
                xmlTextWriter.Formatting = Formatting.Indented

                'Security
                xmlTextWriter.WriteStartElement("FavoritesGroupsSecurity")

                'Security\Users
                xmlTextWriter.WriteStartElement("Users")
                ' The administrator entry depends on UsePasswords, while manager, operator and
                ' guest each depend only on their own flag. So a role can appear even when
                ' UsePasswords is False.
                If Me.UsePasswords Then
                    'Security\Users\User
                    xmlTextWriter.WriteStartElement("User")
                    ' Name takes the enum member's description, while AccessRight takes the
                    ' member's identifier. The two can differ, so code reading this XML must use
                    ' the attribute that matches.
                    xmlTextWriter.WriteAttributeString("Name", EnumTools.GetEnumMemberDescription(GetType(LcdUserAccessRight), LcdUserAccessRight.Administrator))
                    xmlTextWriter.WriteAttributeString("AccessRight", [Enum].GetName(GetType(LcdUserAccessRight), LcdUserAccessRight.Administrator))
                    xmlTextWriter.WriteAttributeString("Password", Me.AdministratorPassword)
                    xmlTextWriter.WriteEndElement()
                End If
                If Me.UseManagerPassword Then
                    'Security\Users\User
                    xmlTextWriter.WriteStartElement("User")
                    xmlTextWriter.WriteAttributeString("Name", EnumTools.GetEnumMemberDescription(GetType(LcdUserAccessRight), LcdUserAccessRight.Manager))
                    xmlTextWriter.WriteAttributeString("AccessRight", [Enum].GetName(GetType(LcdUserAccessRight), LcdUserAccessRight.Manager))
                    xmlTextWriter.WriteAttributeString("Password", Me.ManagerPassword)
                    xmlTextWriter.WriteEndElement()
                End If
                If Me.UseOperatorPassword Then
                    'Security\Users\User
                    xmlTextWriter.WriteStartElement("User")
                    xmlTextWriter.WriteAttributeString("Name", EnumTools.GetEnumMemberDescription(GetType(LcdUserAccessRight), LcdUserAccessRight.Operator))
                    xmlTextWriter.WriteAttributeString("AccessRight", [Enum].GetName(GetType(LcdUserAccessRight), LcdUserAccessRight.Operator))
                    xmlTextWriter.WriteAttributeString("Password", Me.OperatorPassword)
                    xmlTextWriter.WriteEndElement()
                End If
                If Me.UseGuestPassword Then
                    'Security\Users\User
                    xmlTextWriter.WriteStartElement("User")
                    xmlTextWriter.WriteAttributeString("Name", EnumTools.GetEnumMemberDescription(GetType(LcdUserAccessRight), LcdUserAccessRight.Guest))
                    xmlTextWriter.WriteAttributeString("AccessRight", [Enum].GetName(GetType(LcdUserAccessRight), LcdUserAccessRight.Guest))
                    xmlTextWriter.WriteAttributeString("Password", Me.GuestPassword)
                    xmlTextWriter.WriteEndElement()
                End If
                xmlTextWriter.WriteEndElement()

                'Security\Groups
                xmlTextWriter.WriteStartElement("Groups")
                For Each group In Me.FavoriteGroups
                    'Security\Groups\Group
                    xmlTextWriter.WriteStartElement("Group")
                    xmlTextWriter.WriteAttributeString("Name", group.GroupName)
                    ' Read and ReadWrite are written as enum descriptions, like the User Name
                    ' attribute, not as identifiers like AccessRight.
                    xmlTextWriter.WriteAttributeString("Read", EnumTools.GetEnumMemberDescription(GetType(LcdUserAccessRight), group.GetReadAccessRight))
                    xmlTextWriter.WriteAttributeString("ReadWrite", EnumTools.GetEnumMemberDescription(GetType(LcdUserAccessRight), group.GetReadWriteAccessRight))
                    xmlTextWriter.WriteEndElement()
                Next
                xmlTextWriter.WriteEndElement()

                'End Security
                xmlTextWriter.WriteEndElement()
            End Using

            ' The text is read after the inner Using has closed the XmlTextWriter, which flushes
            ' all output into the StringWriter. A StringWriter still returns its text after being
            ' closed.
            Return xmlStream.ToString()
        End Using
    End Function

#End Region ' Methods

End Class
End Namespace
