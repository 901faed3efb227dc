Namespace Properties

    ''' <summary>
    ''' Attribute used to determine if a property is reportable.
    ''' </summary>
    ''' <remarks></remarks>
    <AttributeUsage(AttributeTargets.Property Or AttributeTargets.Field, AllowMultiple:=False)> _
    Public NotInheritable Class ReportableAttribute : Inherits Attribute : Implements IBooleanAttribute

#Region " Private Members "

        ''' <summary>
        ''' Reportable flag.
        ''' </summary>
        ''' <remarks></remarks>
        Private m_Reportable As Boolean

        ''' <summary>
        ''' 0 when a constructor without weight is used.
        ''' </summary>
        Private m_Weight As Integer

        ''' <summary>
        ''' String.Empty when a constructor without name is used; Nothing only if passed explicitly.
        ''' </summary>
        Private m_CustomName As String

#End Region 'Private Members

#Region " Properties "

        ''' <summary>
        ''' Gets the serializable flag.
        ''' </summary>
        Public ReadOnly Property Reportable() As Boolean
            Get
                Return Me.m_Reportable
            End Get
        End Property

        Public ReadOnly Property Weight() As Integer
            Get
                Return Me.m_Weight
            End Get
        End Property

        Public ReadOnly Property CustomName() As String
            Get
                Return Me.m_CustomName
            End Get
        End Property

#End Region 'Properties

#Region " Public Methods "

        ''' <summary>
        ''' Initializes a new instance of the ReportableAttribute class.
        ''' </summary>
        ''' <param name="reportable">The reportable flag.</param>
        Public Sub New(ByVal reportable As Boolean)
            ' All overloads chain to the three-argument constructor, so the defaults (weight 0,
            ' empty name) live in one place.
            Me.New(reportable, 0, String.Empty)
        End Sub

        Public Sub New(ByVal reportable As Boolean, ByVal weight As Integer)
            Me.New(reportable, weight, String.Empty)
        End Sub

        ''' <summary>
        ''' Initializes a new instance of the ReportableAttribute class.
        ''' </summary>
        ''' <param name="reportable">The reportable flag.</param>
        Public Sub New(ByVal reportable As Boolean, ByVal customName As String)
            ' New(True, 5) binds the Integer overload and New(True, "x") this one; the second
            ' argument's type alone selects.
            Me.New(reportable, 0, customName)
        End Sub

        ''' <summary>
        ''' Initializes a new instance of the ReportableAttribute class.
        ''' </summary>
        ''' <param name="reportable">The reportable flag.</param>
        Public Sub New(ByVal reportable As Boolean, ByVal weight As Integer, ByVal customName As String)
            Me.m_Reportable = reportable
            Me.m_Weight = weight
            Me.m_CustomName = customName
        End Sub

        ''' <summary>
        ''' Gets the Reportable flag.
        ''' </summary>
        Private ReadOnly Property IBooleanAttribute_IsTrue() As Boolean Implements IBooleanAttribute.IsTrue
            Get
                ' Only the Reportable flag is exposed through IBooleanAttribute; Weight and
                ' CustomName cannot be read that way.
                Return Me.Reportable
            End Get
        End Property

#End Region 'Public Methods

    End Class 'ReportableAttribute

End Namespace 'Braretix.Shared.Properties
