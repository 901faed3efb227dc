' Writes a sunblind output resource as JSON with the attributes from
' IP2SunblindOutputResourceJsonAttributeProvider. It drops properties that do not apply to the
' current output type and adds a "key" entry. IP2SunblindOutputResourceGfxJsonWriter registers
' this writer for the "WriteSunblindOutput" request.
Imports Braretix.Shared.Json
Imports Braretix.Shared.Properties
Imports Newtonsoft.Json.Linq
Imports System

Namespace Configuration.IP2.Synchronization
    <ObjectAttributeProvider(GetType(IP2SunblindOutputResourceJsonAttributeProvider))>
    Public Class IP2SunblindOutputResourceJsonWriter
        Inherits IPResourceJsonWriter

        Public Sub New()
            MyBase.New()
        End Sub

#Region "Properties"

        ''' <summary>
        ''' Typed view over the base ObjectToWrite; the cast throws for an unrelated type.
        ''' </summary>
        Public Overloads Property ObjectToWrite As IP2BacnetSunblindOutputResource
            Set(value As IP2BacnetSunblindOutputResource)
                MyBase.ObjectToWrite = value
            End Set
            Get
                Return CType(MyBase.ObjectToWrite, IP2BacnetSunblindOutputResource)
            End Get
        End Property

        Public Overrides Function CanWrite(objectType As Type) As Boolean
            Return GetType(IP2BacnetSunblindOutputResource).IsAssignableFrom(objectType)
        End Function

        ''' <summary>
        ''' With IsOutputTypeSMI True, BootDelay, TranslationTime and RotationTime are omitted and
        ''' RotationRatio is written. With False, only RotationRatio is omitted. Keep these cases in
        ''' step with the reader's filter.
        ''' </summary>
        Protected Overrides Function ShouldWriteProperty(prop As ObjectProperty) As Boolean
            If Not MyBase.ShouldWriteProperty(prop) Then
                Return False
            End If

            ' Get output type.
            Select Case True
                Case prop Is ObjectToWrite.BootDelay ' Called only on SCO.
                    Return Not ObjectToWrite.IsOutputTypeSMI
                Case prop Is ObjectToWrite.TranslationTime ' Called only on SCO.
                    Return Not ObjectToWrite.IsOutputTypeSMI
                Case prop Is ObjectToWrite.RotationTime ' Called only on SCO.
                    Return Not ObjectToWrite.IsOutputTypeSMI
                Case prop Is ObjectToWrite.RotationRatio ' Called only on Rotation sunblind output. On SMI.
                    Return ObjectToWrite.IsOutputTypeSMI
                Case Else
                    Return True
            End Select
        End Function

        ''' <summary>
        ''' The key is added after the base virtual entries.
        ''' </summary>
        Protected Overrides Sub WriteVirtualPropertiesToJObject(rootNode As JContainer)
            MyBase.WriteVirtualPropertiesToJObject(rootNode)

            ' Key.
            WriteKeyToJObject(rootNode)
        End Sub

#End Region

#Region "Methods"

        ''' <summary>
        ''' The value written at the "key" path is whatever GetOutputId returns for the resource.
        ''' </summary>
        Private Sub WriteKeyToJObject(rootNode As JContainer)
            JsonTools.WriteElementValueFromPath(rootNode, "key", ObjectToWrite.GetOutputId())
        End Sub

#End Region

    End Class
End Namespace
