' Reads a sunblind output resource from JSON, using the attributes from
' IP2SunblindOutputResourceJsonAttributeProvider. It filters the properties it reads by output
' type. ShouldReadProperty applies the same rules as the filter in
' IP2SunblindOutputResourceJsonWriter, so what one writes the other reads back.
Imports Braretix.Gpl.Model.Configuration.Common
Imports Braretix.Shared.Properties
Imports Newtonsoft.Json.Linq
Imports System

Namespace Configuration.IP2.Synchronization

    <ObjectAttributeProvider(GetType(IP2SunblindOutputResourceJsonAttributeProvider))>
    Public Class IP2SunblindOutputResourceJsonReader
        Inherits IPResourceJsonReader

        Public Sub New()
            MyBase.New()
        End Sub

#Region "Properties"

        ''' <summary>
        ''' Typed view over the base ObjectToRead; the cast throws if another resource type was set.
        ''' </summary>
        Public Overloads Property ObjectToRead As IP2BacnetSunblindOutputResource
            Set(value As IP2BacnetSunblindOutputResource)
                MyBase.ObjectToRead = value
            End Set
            Get
                Return CType(MyBase.ObjectToRead, IP2BacnetSunblindOutputResource)
            End Get
        End Property

        Public Overrides Function CanRead(objectType As Type) As Boolean
            Return GetType(IP2BacnetSunblindOutputResource).IsAssignableFrom(objectType)
        End Function

        ''' <summary>
        ''' The base filter runs first; this override only narrows it.
        ''' </summary>
        Protected Overrides Function ShouldReadProperty(prop As ObjectProperty) As Boolean
            If Not MyBase.ShouldReadProperty(prop) Then
                Return False
            End If

            ' Get output type.
            Select Case True
                ' Each case compares by reference and tests IsOutputTypeSMI on the current object.
                ' When it is True, BootDelay, TranslationTime and RotationTime are skipped and
                ' RotationRatio is read. When it is False, RotationRatio is skipped and the other
                ' three are read.
                Case prop Is ObjectToRead.BootDelay ' Called only on SCO.
                    Return Not ObjectToRead.IsOutputTypeSMI
                Case prop Is ObjectToRead.TranslationTime ' Called only on SCO.
                    Return Not ObjectToRead.IsOutputTypeSMI
                Case prop Is ObjectToRead.RotationTime ' Called only on SCO.
                    Return Not ObjectToRead.IsOutputTypeSMI
                Case prop Is ObjectToRead.RotationRatio ' Called only on Rotation sunblind output. On SMI.
                    Return ObjectToRead.IsOutputTypeSMI
                Case Else
                    Return True
            End Select
        End Function

#End Region

    End Class
End Namespace
