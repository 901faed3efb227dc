' Describes one configuration property of a functional profile read from a resource file through
' LCADRF32Lib. LoadFpt fills the inherited fields in one pass, using the owning file's handle, the
' profile's Fpt.Index and this property's own Index. The read-only properties then return those
' stored values. Value is derived from Format, and its setter ignores what it is given.
Imports LCADRF32Lib

Namespace Lon.Drf
	Public Class LdrfProfileConfigurationProperty
		Inherits ProfileConfigurationProperty

		Public Overrides Property RawValue() As Byte()
			Get
				Return m_RawValue
			End Get
			Set(ByVal value As Byte())
				m_RawValue = value
			End Set
		End Property

		Public Overrides Property Value() As Object
			Get
				' With no format, Value returns an empty string, not Nothing. Callers that test
				' for Nothing will not see a missing format.
				If Format IsNot Nothing Then
					Return Format.TypeRootNode.Value
				Else
					Return String.Empty
				End If
			End Get

			Set(value As Object)
				' We don't allow default types changes on Profile CPs.
			End Set
		End Property

		Friend ReadOnly Property File() As LdrfProfileFile
			Get
				' CType throws InvalidCastException if Source is anything other than an
				' LdrfProfileFile. LoadFpt depends on this property for the handle and both
				' managers.
				Return CType(Source, LdrfProfileFile)
			End Get
		End Property

		Public Overrides ReadOnly Property Mandatory() As Boolean
			Get
				Return m_Mandatory
			End Get
		End Property

		Public Overrides ReadOnly Property MemberNumber() As Integer
			Get
				Return m_MemberNumber
			End Get
		End Property

		Public Overrides ReadOnly Property LanguageNameIndex() As Integer
			Get
				Return m_LanguageNameIndex
			End Get
		End Property

		Public Overrides ReadOnly Property LanguageNameScope() As Integer
			Get
				Return m_LanguageNameScope
			End Get
		End Property

		Public Overrides ReadOnly Property LanguageCommentScope() As Integer
			Get
				Return m_LanguageCommentScope
			End Get
		End Property

		Public Overrides ReadOnly Property LanguageCommentIndex() As Integer
			Get
				Return m_LanguageCommentIndex
			End Get
		End Property

		Public Overrides ReadOnly Property Flags() As ConfigurationPropertyFlags
			Get
				Return m_Flags
			End Get
		End Property

		' Name of the configuration property
		Public Overrides Property Name() As String
			Get
				Return m_Name
			End Get
			Set(ByVal value As String)
				m_Name = value
			End Set
		End Property

		' Index for the STypedef of this configuration property element. (zero based)
		Public Overrides ReadOnly Property TypeIndex() As Integer
			Get
				Return m_TypeIndex
			End Get
		End Property

		' Scope for this configuration property element.
		Public Overrides ReadOnly Property TypeScope() As FileScope
			Get
				Return m_TypeScope
			End Get
		End Property

		Public Overrides ReadOnly Property TypeInherited() As Boolean
			Get
				Return False
			End Get
		End Property

		Public Overrides ReadOnly Property IsNci() As Boolean
			Get
				Return False
			End Get
		End Property

		Public Overrides ReadOnly Property LonMarkMemberNumber() As Integer
			Get
				Return m_LonMarkMemberNumber
			End Get
		End Property


		Friend Sub New(owner As LdrfProfileLonMarkObject, ByVal index As Integer)
			MyBase.New(owner, index)
		End Sub

		Protected Overrides Sub LoadFpt()

			Dim flags As Integer
			Dim configurationValue As String = ""

			' The call fills most fields by reference in one step, so the argument order must
			' match the library's parameter order exactly. Flags and the default value come back
			' into locals and are converted below.
			File.DrfResourceManager.GetFPTCP(File.Handle, Fpt.Index, Me.Index, m_LonMarkMemberNumber, m_Name, m_Mandatory, m_LanguageNameScope,
									  m_LanguageNameIndex, m_LanguageCommentScope, m_LanguageCommentIndex, m_TypeScope, m_TypeIndex,
									  flags, configurationValue, m_MinimumValue, m_MaximumValue)
			File.FileManager.GetFPTCPMemberNumber(File.Handle, Fpt.Index, Me.Index, m_MemberNumber)

			' Only the low seven bits are kept. For example, &HFF becomes &H7F, and &H80 becomes
			' 0.
			m_Flags = CType(flags And &H7F, ConfigurationPropertyFlags)

			' When the default value string is empty, m_RawValue is left as it was before this
			' call.
			If Not String.IsNullOrEmpty(configurationValue) AndAlso configurationValue.Length > 0 Then

				m_RawValue = Xif.Tools.LoadValues(configurationValue)
			End If
		End Sub

	End Class
End Namespace
