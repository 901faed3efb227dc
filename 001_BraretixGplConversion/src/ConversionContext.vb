' Sets up shared state for a conversion run: the XML rule text, the target measurement system and
' the conversion manager. The constructor hands the manager to the base first, fills the
' properties, and then loads the rules. Loading registers the executing assembly with the manager
' and reads the XML rules. It then switches off any boolean option whose Usage does not match this
' context's kind: "Ax" for AxConversionContext instances and String.Empty for every other context.
Imports Braretix.Shared
Imports Braretix.Shared.Rules
Imports Braretix.Network
Imports Braretix.Gpl.Conversion.Rules
Imports AxConversion = Braretix.Gpl.Conversion.Ax

Public MustInherit Class ConversionContext
    Inherits RuleContext

    Private m_XmlRules As String

    Public Property XmlRules As String
        Get
            Return m_XmlRules
        End Get
        Protected Set(ByVal value As String)
            m_XmlRules = value
        End Set
    End Property

    '===========================================================================================================

    Public Property MeasurementSystem As Braretix.Network.Data.MeasurementSystem

    Public Property RuleManager As ConversionManager

#Region "Constructor"
    ''' <summary>
    ''' The same manager object serves as the base RuleContext manager and as RuleManager.
    ''' </summary>
    Protected Sub New(ByVal manager As Rules.ConversionManager, ByVal target As Braretix.Network.Data.MeasurementSystem, ByVal xmlRules As String)

        MyBase.New(manager)

        Me.MeasurementSystem = target
        Me.XmlRules = xmlRules
        Me.RuleManager = manager
        ' LoadRules runs at the end of this constructor, before a derived constructor body runs,
        ' so a derived class's own fields (such as Project) are not yet set while the rules load.
        Me.LoadRules(manager, xmlRules)

    End Sub
#End Region

    Private Sub LoadRules(ByVal manager As Rules.ConversionManager, ByVal xmlRules As String)

        manager.RegisterAssembly(System.Reflection.Assembly.GetExecutingAssembly)
        manager.LoadXmlRules(xmlRules)

        ' TypeOf Me tests the runtime type, so a derived AxConversionContext is already detected
        ' while this base constructor runs.
        Dim isAxConversion As String = CStr(IIf(TypeOf Me Is AxConversion.AxConversionContext, "Ax", String.Empty))

        For Each item As Object In manager.Options
            Dim convOption = TryCast(item, Conversion.Options.ConversionBooleanOption)
            If (convOption IsNot Nothing) Then
                ' This can only switch an option off, never on. For example, an option with Value
                ' True and Usage "Ax" stays True in an Ax context but becomes False in any other
                ' context. Equals compares case-sensitively.
                convOption.Value = convOption.Value And convOption.Usage.Equals(isAxConversion)
            End If 'If
        Next

    End Sub

End Class 'ConversionContext
