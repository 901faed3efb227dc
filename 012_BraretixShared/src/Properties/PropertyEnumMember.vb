Namespace Properties

    ''' <summary>
    ''' Represent a possible value for a property whose type is an Enumeration.
    ''' </summary>
    ''' <remarks>
    ''' Contrary to the actual enum, the member's name is permitted to contain invalid identifiers.
    ''' </remarks>
    Public Class PropertyEnumMember
        ''' <summary>
        ''' The numerical value of the enum type associated with the member.
        ''' </summary>
        Private m_NumericValue As Double
        ''' <summary>
        ''' The numerical value of the enumerated member associated to the data.
        ''' </summary>
        Public ReadOnly Property NumericValue() As Double
            Get
                Return m_NumericValue
            End Get
        End Property
        ''' <summary>
        ''' The name of the member.
        ''' </summary>
        Private m_Name As String
        ''' <summary>
        ''' The name of the member.
        ''' </summary>
        Public ReadOnly Property Name() As String
            Get
                Return m_Name
            End Get
        End Property

        ''' <summary>
        ''' Initializes a new instance of the class from a name and numerical value.
        ''' </summary>
        ''' <param name="numericValue">
        ''' The numerical value of the enumerated member associated with this instance.
        ''' </param>
        ''' <param name="name">
        ''' The name associated with this enumerated member.
        ''' </param>
        Public Sub New(ByVal numericValue As Double, ByVal name As String)
            ' The name is stored as given and is never checked against an actual enum, so it may
            ' hold any text.
            m_NumericValue = numericValue
            m_Name = name
        End Sub

        ''' <summary>
        ''' The image shown beside the member's name, or Nothing.
        ''' </summary>
        Private m_Image As System.Drawing.Image

        Public ReadOnly Property Image() As System.Drawing.Image
            Get
                Return m_Image
            End Get
        End Property

        ''' <summary>
        ''' Initializes a new instance of the class from a name, numerical value and image.
        ''' </summary>
        Public Sub New(ByVal numericValue As Double, ByVal name As String, ByVal image As System.Drawing.Image)
            Me.New(numericValue, name)
            m_Image = image
        End Sub

        ''' <summary>
        ''' Initializes a new instance of the class from a <see cref="System.Enum">Enum</see> value.
        ''' </summary>
        ''' <param name="enumValue">
        ''' The enum value to use for the new property enumMember.
        ''' </param>
        ''' <remarks>
        ''' The name of the member will derive from the value stored inside the <see cref="System.ComponentModel.DescriptionAttribute">DescriptionAttribute</see> if it is found, otherwise, from the constant name itself.
        ''' </remarks>
        Public Sub New(ByVal enumValue As [Enum])
            ' Convert.ToInt32 throws OverflowException for enum values outside the Int32 range,
            ' such as large UInt32 or Int64 members. This happens even though the field is a
            ' Double.
            m_NumericValue = Convert.ToInt32(enumValue)
            m_Name = Tools.EnumTools.GetEnumMemberDescription(enumValue.GetType, enumValue)
        End Sub

    End Class

End Namespace
