Imports System.Xml
Imports Braretix.Shared.Xml
Imports Braretix.Shared.Properties
Imports Braretix.Gpl.Model.Platforms

Namespace Compatibility

    ''' -----------------------------------------------------------------------------
    ''' Class:	ResourcePropertyCopyRule
    ''' 
    ''' -----------------------------------------------------------------------------
    ''' <summary>
    ''' Copy the properties of the old resource to the new resource.
    ''' </summary>
    ''' <remarks>
    ''' The rule works by copying from (or to) properties that are already initialized in the new resource.
    ''' Properties not copied will use the function ConfigurableResource.UpdateProperties of the new resource
    ''' to be updated.
    ''' 
    ''' The order of rules is very important. This rule uses the changes list of the parent AdvancedResourceRule;
    ''' the changes list is filled with all the changes made by the different child rules of the 'AdvancedResourceCopy'.
    ''' </remarks>
    ''' -----------------------------------------------------------------------------
    Public Class ResourcePropertyCopyRule
        Inherits ProjectConversionRule

#Region "Methods"
        ''' -----------------------------------------------------------------------------
        ''' <summary>
        ''' 	Creates a new instance of <see cref="ResourcePropertyCopyRule">ResourcePropertyCopyRule</see>.
        ''' </summary>
        ''' <remarks>
        ''' </remarks>
        ''' -----------------------------------------------------------------------------
        Public Sub New()
            MyBase.New()

        End Sub

        ''' -----------------------------------------------------------------------------
        ''' <summary>
        ''' 	Creates a new instance of <see cref="ResourcePropertyCopyRule">ResourcePropertyCopyRule</see>.
        ''' </summary>
        ''' <param name="xmlNode">The Xml node where the rule is defined.</param>
        ''' <remarks>
        ''' </remarks>
        ''' -----------------------------------------------------------------------------
        Public Sub New(ByVal xmlNode As XmlNode)
            MyBase.New(xmlNode)
            ' "from" names the property read on the old resource and "to" the property written on
            ' the new one, so a property can change name during the copy.
            Me.m_FromName = XmlTools.GetAttributeValue("from", xmlNode)
            Me.m_ToName = XmlTools.GetAttributeValue("to", xmlNode)
        End Sub

        ''' -----------------------------------------------------------------------------
        ''' <summary>
        ''' Runs the rule
        ''' </summary>
        ''' <param name="project"></param>
        ''' <returns></returns>
        ''' <remarks>
        ''' </remarks>
        ''' -----------------------------------------------------------------------------
        Protected Overrides Function InternalRun(ByVal project As Project, ByVal platform As Platform, ByVal parentOutput As ConversionRuleOutput) As ConversionRuleOutput
            ' The pairs come from the parent's output, so this rule must be nested inside an
            ' AdvancedResourceCopy rule. Any other parent, including Nothing for a top-level rule,
            ' throws here.
            If Not TypeOf parentOutput Is AdvancedResourceCopyRuleOutput Then
                Throw New InvalidOperationException("The ResourcePropertyCopy rule can only be used as a child rule of a AdvancedResourceCopy rule.")
            End If

            Dim parentRuleOutput As AdvancedResourceCopyRuleOutput = CType(parentOutput, AdvancedResourceCopyRuleOutput)

            ' The changes list holds the old/new resource pairs recorded by the parent and by
            ' sibling rules that ran earlier. If none ran yet, the list is empty and nothing is
            ' copied.
            For Each change As AdvancedResourceCopyChangeInfo In parentRuleOutput.Changes

                Dim oldProperty As ObjectProperty = change.OldResource.Properties(Me.m_FromName)
                Dim newProperty As ObjectProperty = change.NewResource.Properties(Me.m_ToName)

                ' When either lookup returns Nothing, that pair is skipped without error. The new
                ' property keeps the value it was initialized with.
                If oldProperty IsNot Nothing AndAlso newProperty IsNot Nothing Then
                    oldProperty.CopyTo(newProperty)
                    ' The copied value is saved on every pair so it is kept on the new resource.
                    newProperty.Save()
                End If
            Next

            ' A plain output is returned, so child rules of this rule do not receive the
            ' AdvancedResourceCopy changes list.
            Return New ConversionRuleOutput(Me, parentOutput)
        End Function

#End Region

#Region "Properties"
        Private m_FromName As String
        ''' -----------------------------------------------------------------------------
        ''' <value>
        ''' 	Gets or sets the name of the first resource object from where we collect the properties to copy.
        ''' </value>
        ''' <remarks>
        ''' </remarks>
        ''' -----------------------------------------------------------------------------
        Public Property FromName() As String
            Get
                Return Me.m_FromName
            End Get
            Set(ByVal value As String)
                Me.m_FromName = value
            End Set
        End Property

        Private m_ToName As String
        ''' -----------------------------------------------------------------------------
        ''' <value>
        ''' 	Gets or sets the name of the second resource object where we copy the properties to.
        ''' </value>
        ''' <remarks>
        ''' </remarks>
        ''' -----------------------------------------------------------------------------
        Public Property ToName() As String
            Get
                Return Me.m_ToName
            End Get
            Set(ByVal value As String)
                Me.m_ToName = value
            End Set
        End Property

#End Region

    End Class
End Namespace
