' Forms the base of every conversion rule built from an XML node. The constructor gives each
' instance a sequential id. It resolves the model type named by the "type" attribute, which may
' carry an assembly suffix after a comma or start with a dot to mark a relative name. It then
' reads "formatName" and logs an error or warning when either is missing, without failing. Finally
' it writes a creation trace whose lines come from GetTraceItems, which subclasses extend by
' calling the base and appending. Run-time messages gathered with AddConversionInfo are logged by
' the derived InternalRun methods.
Imports System.Collections.Generic
Imports System.Xml
Imports Braretix.Shared
Imports Braretix.Shared.Xml
Imports Braretix.Shared.Tools
Imports Braretix.Shared.Rules
Imports Braretix.Network
Imports Braretix.Gpl.Conversion.Tools.Loggers

Namespace Gfx.Rules

    Public MustInherit Class BaseConversionRule
        Inherits Rule

        ''' <summary>
        ''' The default assembly is used when the type attribute has no comma. The two namespaces
        ''' are prefixed to relative names that start with a dot.
        ''' </summary>
        Private Const GfxModelAssemblyName As String = "RALNEZO.Gpl.Model"
        Private Const GfxModelResourceBaseNamespace As String = "Braretix.Gpl.Model.Configuration"
        Private Const GfxModelBlockBaseNamespace As String = "Braretix.Gpl.Model.Shapes.Blocks"

        Private _ObjectType As Type
        Private _FormatName As String

        ''' <summary>
        ''' This counter is shared by every rule type derived from this class, so ids are unique
        ''' across all of them, starting at 0.
        ''' </summary>
        Protected Shared ClassCount As Long = 0

        Private m_ClassInstanceId As Long
        ''' <summary>
        ''' Accumulates the messages added through AddConversionInfo. The derived InternalRun
        ''' methods log the whole list, and nothing here resets it.
        ''' </summary>
        Private m_ConversionInfo As New List(Of String)

        Public ReadOnly Property ConversionInfo As List(Of String)
            Get
                Return Me.m_ConversionInfo
            End Get
        End Property

        Public Property ClassInstanceId As Long
            Get
                Return m_ClassInstanceId
            End Get
            Private Set(ByVal value As Long)
                m_ClassInstanceId = value
            End Set
        End Property

        Public Property ObjectType As Type
            Get
                Return Me._ObjectType
            End Get
            Protected Set(ByVal value As Type)
                Me._ObjectType = value
            End Set
        End Property

        Public Property FormatName As String
            Get
                Return Me._FormatName
            End Get
            Protected Set(ByVal value As String)
                Me._FormatName = value
            End Set
        End Property

        Protected Sub New(ByVal owner As [Shared].Rules.RuleManager, ByVal xmlNode As XmlNode)

            MyBase.New(owner, xmlNode)

            ' The id is assigned before anything is logged, so the error and warning messages
            ' below can include it.
            RegisterClassInstance()

            Dim objectTypeString As String = XmlTools.GetAttributeValue("type", xmlNode)
            Dim assemblyName As String = GfxModelAssemblyName
            ' Example: "X.Y, Asm" has its comma at index 3, giving assemblyName "Asm" and type
            ' "X.Y". A comma at index 0 is not treated as a separator.
            Dim index As Integer = objectTypeString.IndexOf(",")
            If (index > 0) Then
                assemblyName = objectTypeString.Substring(index + 1).Trim()
                objectTypeString = objectTypeString.Substring(0, index)
            End If 'If

            ' A leading dot marks a relative name. Resource rules prefix the Configuration
            ' namespace, all others the Blocks namespace; e.g. ".Bacnet.BacnetPidLoop" becomes
            ' "Braretix.Gpl.Model.Shapes.Blocks.Bacnet.BacnetPidLoop".
            If (objectTypeString.StartsWith(".")) Then
                ' Me is already the derived instance during base construction, so this test sees
                ' the concrete rule type.
                If (TypeOf Me Is ResourceConversionRule) Then
                    objectTypeString = GfxModelResourceBaseNamespace + objectTypeString
                Else
                    objectTypeString = GfxModelBlockBaseNamespace + objectTypeString
                End If
            End If

            Me.ObjectType = Tools.ModelObjects.GetTypeByFullNameWithAssemblyName(objectTypeString, assemblyName)
            ' An unknown type is only logged; the rule is still built, with ObjectType Nothing.
            If (Me.ObjectType Is Nothing) Then Logger.Error(String.Format("The type {0} was not found/or couldn't load [InstanceId: {1}]!", objectTypeString, ClassInstanceId))

            Me.FormatName = XmlTools.GetAttributeValue("formatName", xmlNode)
            If (String.IsNullOrEmpty(Me.FormatName)) Then Logger.Warn(String.Format("The format name was not defined in the xml file [InstanceId: {0}]!", ClassInstanceId))

            ' The trace is written from inside the base constructor, before derived constructors
            ' assign their own fields. That is why derived GetTraceItems overrides re-read their
            ' attributes from xmlNode.
            Me.TraceCreationInfo(xmlNode)

        End Sub

        Protected Overridable Sub TraceCreationInfo(ByVal xmlNode As XmlNode)

            ' Returning early skips building the trace lines entirely when tracing is off.
            If Not Logger.IsTraceEnabled Then Exit Sub

            Logger.Trace(String.Format("Begin of the instance creation trace for the class instance id {0}:", ClassInstanceId))
            For Each msg In GetTraceItems(xmlNode)
                Logger.Trace(msg)
            Next 'msg
            Logger.Trace(String.Format("End of the instance creation trace for the class instance id {0}:", ClassInstanceId))

        End Sub

        Protected Overridable Function GetTraceItems(ByVal xmlNode As XmlNode) As List(Of String)

            Dim list As New List(Of String)

            list.Add(String.Format("   The class type is '{0}'.", Me.GetType.Name))

            If (Me.ObjectType Is Nothing) Then
                list.Add(String.Format("   Object Type was not found."))
            Else
                list.Add(String.Format("   Object Type was loaded as '{0}'.", Me.ObjectType.Name))
            End If 'If

            If (String.IsNullOrEmpty(Me.FormatName)) Then
                list.Add(String.Format("   The format name was not found in the xml input."))
            Else
                list.Add(String.Format("   The format name is '{0}'.", Me.FormatName))
            End If 'If

            Return list

        End Function

        Private Sub RegisterClassInstance()
            ' The id is the count before the increment: the first rule gets 0, the second gets 1.
            Me.ClassInstanceId = BaseConversionRule.ClassCount
            BaseConversionRule.ClassCount += 1

        End Sub

        Public Sub AddConversionInfo(ByVal value As String)
            ' Null and empty messages are dropped.
            If (Not String.IsNullOrEmpty(value)) Then
                Me.ConversionInfo.Add(value)
            End If 'If
        End Sub

        ''' <summary>
        ''' By default no value counts as reserved, for any unit; subclasses may override this.
        ''' </summary>
        Public Overridable Function IsReservedValue(ByVal value As String, unit As Braretix.Network.Data.Units.Unit) As Boolean
            Return False
        End Function

    End Class 'BaseConversionRule


End Namespace 'Braretix.Gpl.Conversion.Gfx.Rules
