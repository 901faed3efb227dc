Imports Braretix.Network.Data.Lon.Xif

Namespace Lon.Drf
    ''' <summary>
    ''' Configuration property read from a DRF resource through the owning file's managers. Index is
    ''' the 1-based position assigned by LdrfProfileLonMarkObject.LoadFpt.
    ''' </summary>
    Public Class LdrfProfileConfigurationProperty
        Inherits ProfileConfigurationProperty

#Region "Properties"

        ' Used to store the value to be assigned to the network variable (if any).
        Private m_RawValue As Byte()

        ''' <summary>
        ''' Sets / Gets the raw value of this configuration property.
        ''' </summary>
        ''' <value>The raw value of this property -or- <c>null</c> (<c>Nothing</c> in Visual Basic) if the property has no default or fixed
        ''' value.</value>
        Public Overrides Property RawValue As Byte()
            Get
                ' Nothing when the resource supplied no value.
                Return m_RawValue
            End Get

            Set(value As Byte())
                m_RawValue = value
            End Set
        End Property

        ''' <summary>
        ''' Sets / Gets the string representation of this configuration property.
        ''' </summary>
        ''' <value>The value of this property or string.<see cref="string.Empty"/> if the property has no default or fix value.</value>
        Public Overrides Property Value As Object
            Get
                ' Do we have any proper format -IT should be).
                If Format IsNot Nothing Then

                    ' Yes---> Forget about it
                    Return Format.TypeRootNode.Value
                End If

                ' No---> Send back an empty string.
                Return String.Empty
            End Get
            Set(value As Object)
                ' Do nothing, we know how to retrieve the value, but setting it will go through the raw value property.
            End Set
        End Property

        Friend ReadOnly Property File As LdrfProfileFile
            Get
                ' Source must be an LdrfProfileFile; otherwise CType throws InvalidCastException.
                Return CType(Source, LdrfProfileFile)
            End Get
        End Property

        Public Overrides ReadOnly Property Mandatory As Boolean
            Get
                Return m_Mandatory

            End Get
        End Property

        Public Overrides ReadOnly Property MemberNumber As Integer
            Get
                Return m_MemberNumber
            End Get
        End Property
        Public Overrides ReadOnly Property LanguageNameIndex As Integer
            Get
                Return m_LanguageNameIndex
            End Get
        End Property
        Public Overrides ReadOnly Property LanguageNameScope As Integer
            Get
                Return m_LanguageNameScope

            End Get
        End Property
        Public Overrides ReadOnly Property LanguageCommentScope As Integer
            Get
                Return m_LanguageCommentScope
            End Get
        End Property

        Public Overrides ReadOnly Property LanguageCommentIndex As Integer
            Get
                Return m_LanguageCommentIndex
            End Get
        End Property

        Public Overrides ReadOnly Property Flags As ConfigurationPropertyFlags
            Get
                Return m_Flags
            End Get
        End Property

        ''' <summary>
        ''' Gets / Sets the name of this configuration property.
        ''' </summary>
        ''' <value>The name.</value>
        Public Overrides Property Name As String
            Get
                Return m_Name
            End Get
            Set(value As String)
                m_Name = value
            End Set
        End Property
#End Region


        Public Overrides ReadOnly Property TypeIndex As Integer
            Get
                Return m_TypeIndex
            End Get
        End Property

        Public Overrides ReadOnly Property TypeScope As FileScope
            Get
                Return m_TypeScope
            End Get
        End Property

        ''' <summary>
        ''' Return whether this property's type has been inherited from parent or not.
        ''' </summary>
        ''' <value><c>true</c> if this property's type has been inherited from parent, <c>false</c> otherwise.</value>
        ''' <remarks>Note that in the case of a LDRV Profile file, the value is always <c>false</c>.</remarks>
        Public Overrides ReadOnly Property TypeInherited As Boolean
            Get
                Return False
            End Get
        End Property

        ''' <summary>
        ''' Gets a value indicating whether this instance is configuration property (CP) or network configuration input (NCI).
        ''' </summary>
        ''' <value><c>true</c> if this object is an NCI, <c>false</c> if it is a CP.</value>
        Public Overrides ReadOnly Property IsNci As Boolean
            Get
                Return False
            End Get
        End Property

        ''' <summary>
        ''' Filled by GetFPTCP, while MemberNumber comes from a separate FileManager call.
        ''' </summary>
        Public Overrides ReadOnly Property LonMarkMemberNumber As Integer
            Get
                Return m_LonMarkMemberNumber
            End Get
        End Property


        Friend Sub New(owner As LdrfProfileLonMarkObject, index As Integer)
            ' All fields stay at their defaults until LoadFpt runs.
            MyBase.New(owner, index)

        End Sub

        ''' <summary>
        ''' Loads The fpt.
        ''' </summary>
        Protected Overrides Sub LoadFpt()

            ' Define needed objects.
            Dim fpFlags As Integer ' FLAGS KEYWORD
            ' Starts empty, so a property without a value leaves m_RawValue untouched. The flags
            ' are masked to their low seven bits; for example, &HC5 becomes &H45.
            Dim fpValue As String = "" ' VALUE KEYWORD

            ' Read object's FPTCP.
            File.DrfResourceManager.GetFPTCP(File.Handle, Fpt.Index, Index,
                               m_LonMarkMemberNumber, m_Name, m_Mandatory, m_LanguageNameScope, m_LanguageNameIndex, m_LanguageCommentScope, m_LanguageCommentIndex, m_TypeScope, m_TypeIndex, fpFlags, fpValue, m_MinimumValue, m_MaximumValue)

            ' Update the member number property.
            File.FileManager.GetFPTCPMemberNumber(File.Handle, Fpt.Index, Index, m_MemberNumber)

            ' Set flag.
            m_Flags = CType(fpFlags And &H7F, ConfigurationPropertyFlags)

            ' Load the value (if any).
            If Not String.IsNullOrEmpty(fpValue) AndAlso fpValue.Length > 0 Then
                ' Parsed only for a non-empty value. Otherwise any RawValue set earlier is kept.
                m_RawValue = Tools.LoadValues(fpValue)
            End If
        End Sub
    End Class
End Namespace
