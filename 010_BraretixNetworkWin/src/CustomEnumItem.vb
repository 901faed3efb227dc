' Holds one entry of a custom enumeration: a member name, an optional custom name, a numeric
' value, an image and an arbitrary data object. ToString reads DisplayMode to pick which of these
' becomes the item's text. The DefaultValue and Description attributes give designers their
' defaults and help text.
Imports System.ComponentModel

Public Class CustomEnumItem
	Private m_MemberName As String = String.Empty
	Private m_CustomName As String = String.Empty
	Private m_NumericValue As Double = 0
	Private m_DisplayMode As CustomEnumDisplayMode = CustomEnumDisplayMode.CustomName
	Private m_DataObject As Object

	<DefaultValue("")> _
	<Description("Defines the name of an item in the enumeration.")> _
	Public Property MemberName() As String
		Get
			Return m_MemberName
		End Get
		Set(ByVal value As String)
			m_MemberName = value
		End Set
	End Property

	<Description("Defines a custom name to be displayed in the list.")> _
	<DefaultValue("")> _
	Public Property CustomName() As String
		Get
			' An unset or empty custom name falls back to MemberName, so New(3, "Red") gives "Red"
			' here.
			If String.IsNullOrEmpty(m_CustomName) Then Return MemberName
			Return m_CustomName
		End Get
		Set(ByVal value As String)
			m_CustomName = value
		End Set
	End Property

	<DefaultValue(0)> _
	<Description("Defines the numeric value of an item in the enumeration.")> _
	Public Property NumericValue() As Double
		Get
			Return m_NumericValue
		End Get
		Set(ByVal value As Double)
			m_NumericValue = value
		End Set
	End Property

	<Description("Defines the image associated with the current enumeration item.")> _
	<DefaultValue(CStr(Nothing))> _
	Public Property AssociatedImage As Image

	<Description("Defines the object associated with the current enumeration item.")> _
	<DefaultValue(CStr(Nothing))> _
	Public Property DataObject() As Object
		Get
			Return Me.m_DataObject
		End Get
		Set(ByVal value As Object)
			Me.m_DataObject = value
		End Set
	End Property

	<Description("Defines the text to be displayed in the list.")> _
	<DefaultValue(GetType(CustomEnumDisplayMode), "CustomName")> _
	Public Property DisplayMode() As CustomEnumDisplayMode
		Get
			Return m_DisplayMode
		End Get
		Set(ByVal value As CustomEnumDisplayMode)
			m_DisplayMode = value
		End Set
	End Property

	Public Sub New()
	End Sub
	Public Sub New(ByVal numericValue As Double)
		' Every parameterized constructor funnels into the four-argument one, which never sets
		' DisplayMode, so it stays CustomName.
		Me.New(numericValue, String.Empty, String.Empty, Nothing)
	End Sub
	Public Sub New(ByVal numericValue As Double, ByVal memberName As String)
		Me.New(numericValue, memberName, String.Empty, Nothing)
	End Sub
	Public Sub New(ByVal numericValue As Double, ByVal memberName As String, ByVal customName As String)
		Me.New(numericValue, memberName, customName, Nothing)
	End Sub
	Public Sub New(ByVal dataObject As Object)
		Me.New(0, String.Empty, String.Empty, dataObject)
	End Sub
	''' <summary>
	''' Arguments are stored as given, so a Nothing memberName makes MemberName return Nothing.
	''' </summary>
	Public Sub New(ByVal numericValue As Double, ByVal memberName As String, ByVal customName As String, ByVal dataObject As Object)
		Me.m_NumericValue = numericValue
		Me.m_CustomName = customName
		Me.m_MemberName = memberName
		Me.m_DataObject = dataObject
	End Sub

	Public Overrides Function ToString() As String
		Select Case m_DisplayMode
			Case CustomEnumDisplayMode.NumericValue
				' CStr formats with the current culture, so 2.5 may show as "2,5".
				Return CStr(NumericValue)
			Case CustomEnumDisplayMode.MemberName
				Return MemberName
			Case CustomEnumDisplayMode.DataObject
				If Me.DataObject IsNot Nothing Then Return Me.DataObject.ToString()
				Return String.Empty
			' Covers CustomName and any undeclared mode value, inheriting the MemberName fallback.
			Case Else
				Return CustomName
		End Select
	End Function
End Class
