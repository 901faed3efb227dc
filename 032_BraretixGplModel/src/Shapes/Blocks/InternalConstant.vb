Imports System.ComponentModel

Namespace Shapes.Blocks

    ''' <summary>
    ''' Abstract class defining a numerical constant source (enumerated or not) in the schneme.
    ''' </summary>
    <DefaultProperty("SingleValue")>
    <Serializable()>
    Public MustInherit Class InternalConstant
        Inherits Block
        Implements IFormattedSingleOutput

#Region " Public members "

        Public Overrides ReadOnly Property Category() As BlockCategory
            Get
                Return BlockCategory.Constant
            End Get
        End Property

        ''' <summary>
        ''' Returns True if the shape can generate a top level debug point shortcut. 
        ''' </summary>
        ''' <remarks>In fact a constant cannot generate an automatic debug point even if an exported output is connected.</remarks>
        Public Overrides Property CanGenerateAutomaticDebugPoint() As Boolean
            Get
                ' The setter ignores its value, so this always reads False.
                Return False
            End Get
            Set(ByVal Value As Boolean)
            End Set
        End Property
        ''' <summary>
        ''' A Double written here goes through CSng and loses precision beyond Single. A value such
        ''' as 1E+39 becomes infinity.
        ''' </summary>
        <Browsable(False)> <Obsolete("Use SingleValue instead. Value is kept for compatibility only.")>
        Public Property Value() As Double
            Get
                Return Me.SingleValue
            End Get
            Set(ByVal value As Double)
                Me.SingleValue = CSng(value)
            End Set
        End Property

        Protected ReadOnly Property DisplayText() As String Implements ISingleOutput.DisplayText
            Get

                Return PortFormat.GetFormattedSingle(Me.SingleValue, -1)
            End Get
        End Property

        <Browsable(False)>
        Public ReadOnly Property TextFormat() As String Implements IFormattedSingleOutput.TextFormat
            Get
                ' NaN is formatted without consulting the port format. OutputPorts(0) is the
                ' constant's only port, "Output", in both subclasses.
                If Double.IsNaN(Me.SingleValue) Then
                    Return PortFormat.GetFormattedSingle(Single.NaN, -1)
                Else
                    If Me.OutputPorts(0).Format IsNot Nothing Then
                        Return Me.OutputPorts(0).Format.GetFormattedText(Me.SingleValue, Me.Project, -1, True)
                    Else
                        ' Without a port format, the plain composite pattern "{0}" is returned.
                        Return "{0}"
                    End If
                End If
            End Get
        End Property

#End Region

#Region " Private members "

        ''' <summary>
        ''' Gets/Sets the numeric value to be formatted
        ''' </summary>
        ''' <value>The Value as a Single</value>
        Public MustOverride Property SingleValue() As Single

#End Region

#Region " Constructor "

        Protected Sub New()
            MyBase.New()
        End Sub

        Protected Sub New(ByVal info As System.Runtime.Serialization.SerializationInfo, ByVal context As System.Runtime.Serialization.StreamingContext)
            MyBase.New(info, context)
        End Sub

        ''' <summary>
        ''' We should share the first output port with subclasses
        ''' </summary>
        Protected MustOverride ReadOnly Property Output() As IOutputPort Implements ISingleOutput.Output


#End Region

    End Class

End Namespace
