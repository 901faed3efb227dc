' Builds an IO module description from one IOModule XML node. It reads the model entries, id,
' model type, flags and name, then the hardware inputs and outputs, each expanded from a single
' index or an index range. The lookup functions match a channel number to those inputs and outputs
' by its last two decimal digits. The simple constructor creates a module with empty lists, no
' models and an empty model type.
Imports System.Collections.Generic
Imports System.Linq
Imports System.Xml

Namespace Configuration.IP
	''' <summary>
	''' Contains the Bacnet IP IO module information
	''' </summary>
    Public Class BacnetIPIOModuleInfo
        Private m_Id As Integer
        Private m_Name As String
        Private m_ModelType As String
        Private m_Internal As Boolean
        Private m_SupportsHOA As Boolean

        Private m_Inputs As List(Of BacnetIPIOHardwareInputInfo) = New List(Of BacnetIPIOHardwareInputInfo)()
        Private m_Outputs As List(Of BacnetIPIOHardwareOutputInfo) = New List(Of BacnetIPIOHardwareOutputInfo)()
        Private m_Models As List(Of BacnetIPIOModuleModelInfo) = New List(Of BacnetIPIOModuleModelInfo)()

#Region "Properties"
        Public ReadOnly Property Id() As Integer
            Get
                Return m_Id
            End Get
        End Property

        Public ReadOnly Property Name() As String
            Get
                Return m_Name
            End Get
        End Property

        Public ReadOnly Property ModelType() As String
            Get
                Return m_ModelType
            End Get
        End Property

        Public ReadOnly Property [Internal]() As Boolean
            Get
                Return m_Internal
            End Get
        End Property

        Public ReadOnly Property SupportsHOA() As Boolean
            Get
                Return m_SupportsHOA
            End Get
        End Property

        Public ReadOnly Property Inputs() As List(Of BacnetIPIOHardwareInputInfo)
            Get
                Return m_Inputs
            End Get
        End Property

        Public ReadOnly Property Outputs() As List(Of BacnetIPIOHardwareOutputInfo)
            Get
                Return m_Outputs
            End Get
        End Property

        Public ReadOnly Property Models() As List(Of BacnetIPIOModuleModelInfo)
            Get
                Return m_Models
            End Get
        End Property

#End Region

#Region "Constructors"
        Public Sub New(id As Integer, name As String)
            m_Id = id
            ' ModelType is set to an empty string so it is never Nothing, because
            ' GetModuleFromModelType calls Equals on it directly.
            m_ModelType = String.Empty
            m_Name = name
        End Sub


        Public Sub New(node As XmlNode)
            LoadFromXmlNode(node)
        End Sub

#End Region

#Region "Methods"
        Private Sub LoadFromXmlNode(node As XmlNode)
            ' Models must be read first because the module name is taken from the first model when
            ' any exist.
            LoadModelsFromXmlNode(node)

            ' A missing id gives 0, the same value the manager uses as NoneModuleId.
            m_Id = CInt([Shared].Xml.XmlTools.GetAttributeValue("id", node, 0))
            m_ModelType = [Shared].Xml.XmlTools.GetAttributeValue("modelType", node, String.Empty)
            ' Only the exact lowercase text "true" sets the flag; "True" or "1" leave it False.
            m_Internal = [Shared].Xml.XmlTools.GetAttributeValue("internal", node, "false") = "true"
            m_SupportsHOA = [Shared].Xml.XmlTools.GetAttributeValue("supportsHOA", node, "false") = "true"

            If Models.Count > 0 Then
                m_Name = Models(0).ModelName
            Else
                ' The node's own name attribute, defaulting to "IO Module", is used only when
                ' there are no Model entries.
                m_Name = [Shared].Xml.XmlTools.GetAttributeValue("name", node, "IO Module")
            End If

            LoadInputsFromXmlNode(node)
            LoadOutputsFromXmlNode(node)
        End Sub

        Private Sub LoadInputsFromXmlNode(node As XmlNode)
            ' The list is cleared so it holds only the entries of this node.
            m_Inputs.Clear()

            For Each inputNode As XmlNode In node.SelectNodes("child::HardwareInput")
                Dim index As Integer = CInt([Shared].Xml.XmlTools.GetAttributeValue("index", inputNode, -1))
                Dim startIndex As Integer = CInt([Shared].Xml.XmlTools.GetAttributeValue("startIndex", inputNode, -1))
                Dim endIndex As Integer = CInt([Shared].Xml.XmlTools.GetAttributeValue("endIndex", inputNode, -1))

                ' An explicit index takes precedence over a range. An index attribute of -1 counts
                ' as absent.
                If index = -1 Then
                    If startIndex = -1 OrElse endIndex = -1 Then
                        Throw New InvalidOperationException("The harware input definition doesn't specify a valid index range: " + inputNode.OuterXml)
                    End If

                    ' The range is inclusive: startIndex 1 and endIndex 4 add inputs 1, 2, 3 and
                    ' 4, each parsed from the same node. If startIndex exceeds endIndex, nothing
                    ' is added and no error is raised.
                    For i As Integer = startIndex To endIndex
                        m_Inputs.Add(New BacnetIPIOHardwareInputInfo(i, inputNode))
                    Next

                Else
                    m_Inputs.Add(New BacnetIPIOHardwareInputInfo(index, inputNode))
                End If
            Next
        End Sub

        Private Sub LoadOutputsFromXmlNode(node As XmlNode)
            m_Outputs.Clear()

            For Each outputNode As XmlNode In node.SelectNodes("child::HardwareOutput")
                Dim index As Integer = CInt([Shared].Xml.XmlTools.GetAttributeValue("index", outputNode, -1))
                Dim startIndex As Integer = CInt([Shared].Xml.XmlTools.GetAttributeValue("startIndex", outputNode, -1))
                Dim endIndex As Integer = CInt([Shared].Xml.XmlTools.GetAttributeValue("endIndex", outputNode, -1))

                If index = -1 Then
                    If startIndex = -1 OrElse endIndex = -1 Then
                        Throw New InvalidOperationException("The harware output definition doesn't specify a valid index range: " + outputNode.OuterXml)
                    End If

                    ' Outputs use the same inclusive range expansion as inputs, with one output
                    ' per index.
                    For i As Integer = startIndex To endIndex
                        m_Outputs.Add(New BacnetIPIOHardwareOutputInfo(i, outputNode))
                    Next

                Else
                    m_Outputs.Add(New BacnetIPIOHardwareOutputInfo(index, outputNode))
                End If
            Next
        End Sub

        Private Sub LoadModelsFromXmlNode(node As XmlNode)
            m_Models.Clear()

            ' Only Model elements under a direct ModelInformation child are read. A missing number
            ' gives 0, and a missing name gives "IO Module".
            For Each modelNode As XmlNode In node.SelectNodes("child::ModelInformation/Model")
                Dim modelName As String = [Shared].Xml.XmlTools.GetAttributeValue("name", modelNode, "IO Module")
                Dim modelNumber As Integer = CInt([Shared].Xml.XmlTools.GetAttributeValue("number", modelNode, 0))

                m_Models.Add(New BacnetIPIOModuleModelInfo(modelName, modelNumber))
            Next
        End Sub

		Public Function GetInputInfoFromIndex(index As Integer) As BacnetIPIOHardwareInputInfo
			' Only the last two decimal digits are compared, so 305 matches the input with index
			' 5. The function returns Nothing when no input matches, and the first match when
			' several share an index.
			Return Inputs.FirstOrDefault(Function(info) info.Index = (index Mod 100))
		End Function

		Public Function GetOutputInfoFromIndex(index As Integer) As BacnetIPIOHardwareOutputInfo
			' Outputs are matched the same way as inputs: 1203 finds the output with index 3, or
			' Nothing if there is none.
			Return Outputs.FirstOrDefault(Function(info) info.Index = (index Mod 100))
		End Function

#End Region
    End Class

End Namespace
