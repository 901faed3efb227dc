' Describes one hardware input channel of an IP IO module: its index and the signal
' interpretations and signal types it accepts. The XML constructor fills both lists from
' comma-separated attributes of a definition node. The index-only constructor leaves both lists
' empty. The lists are returned directly, so changes made by callers affect this instance.
Imports System.Collections.Generic
Imports System.Linq
Imports System.Xml

Namespace Configuration.IP
	''' <summary>
	''' Contains the Bacnet IP IO module input hardware input info
	''' </summary>
	Public Class BacnetIPIOHardwareInputInfo
		Private m_Index As Integer
        ''' <summary>
        ''' Entries keep the order read from the attribute, with Disconnected placed first whenever
        ''' it had to be added.
        ''' </summary>
        Private m_SupportedSignalInterpretations As New List(Of BacnetIPInputSignalInterpretation)()
        Private m_SupportedSignalTypes As New List(Of BacnetIPInputSignalType)()

#Region "Properties"
        Public ReadOnly Property Index() As Integer
			Get
				Return m_Index
			End Get
		End Property

        Public ReadOnly Property SupportedSignalInterpretations() As List(Of BacnetIPInputSignalInterpretation)
            Get
                Return m_SupportedSignalInterpretations
            End Get
        End Property

        Public ReadOnly Property SupportedSignalTypes() As List(Of BacnetIPInputSignalType)
            Get
                Return m_SupportedSignalTypes
            End Get
        End Property

#End Region

#Region "Constructors"
        Public Sub New(index As Integer)
            m_Index = index
        End Sub

        Public Sub New(index As Integer, node As XmlNode)
            m_Index = index
            ' The attribute name is singular here, unlike supportedSignalTypes below. A missing
            ' attribute gives an empty string, which goes to the parsing branch and leaves only
            ' Disconnected.
            Dim interpretationsValue As String = [Shared].Xml.XmlTools.GetAttributeValue("supportedSignalInterpretation", node, String.Empty)

            If interpretationsValue.Trim().ToLower() = "all" Then
				m_SupportedSignalInterpretations.AddRange(DirectCast([Enum].GetValues(GetType(BacnetIPInputSignalInterpretation)), IEnumerable(Of BacnetIPInputSignalInterpretation)))
			Else
                ' Entries that do not parse as enum names are dropped without error, and case is
                ' ignored. Repeated names are added again. "A,,B" gives two tokens because empty
                ' pieces are removed.
                For Each supportedSignalInterpretation As String In interpretationsValue.Split(New Char() {","c}, StringSplitOptions.RemoveEmptyEntries)
                    Dim interpretation As BacnetIPInputSignalInterpretation = Nothing
                    If [Enum].TryParse(supportedSignalInterpretation, True, interpretation) Then
                        m_SupportedSignalInterpretations.Add(interpretation)
                    End If
                Next

                'disconnected connection is always supported!
                If Not (m_SupportedSignalInterpretations.Contains(BacnetIPInputSignalInterpretation.Disconnected)) Then
                    ' Disconnected is inserted at position 0 so it comes first. The "all" branch
                    ' needs no such step because it already holds every enum value.
                    m_SupportedSignalInterpretations.Insert(0, BacnetIPInputSignalInterpretation.Disconnected)
                End If
            End If

            Dim typesValue As String = [Shared].Xml.XmlTools.GetAttributeValue("supportedSignalTypes", node, String.Empty)

            ' Unlike interpretations, a missing or empty types attribute means every type is
            ' supported. A value of only spaces is neither empty nor "all", so it yields an empty
            ' list.
            If typesValue.Trim().ToLower() = "all" OrElse String.IsNullOrEmpty(typesValue) Then
                m_SupportedSignalTypes.AddRange(DirectCast([Enum].GetValues(GetType(BacnetIPInputSignalType)), IEnumerable(Of BacnetIPInputSignalType)))
            Else
                For Each supportedSignalType As String In typesValue.Split(New Char() {","c}, StringSplitOptions.RemoveEmptyEntries)
                    Dim type As BacnetIPInputSignalType = Nothing
                    If [Enum].TryParse(supportedSignalType, True, type) Then
                        m_SupportedSignalTypes.Add(type)
                    End If
                Next
            End If

        End Sub


        #End Region

    End Class

End Namespace
