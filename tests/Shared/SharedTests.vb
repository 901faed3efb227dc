' Exercises the shared library's building blocks through small local types. A hand-written binding
' source holding one integer is bound to a property, so value pushes and the sync flag can be
' watched. A tree built from nested nodes is flattened three ways, and a JSON pair with known
' differences is diffed under two key modes and an ignore rule. Objects with a back reference go
' through the XML formatter and must come back as one graph. Property tests cover XML read-back,
' name uniqueness, relation counting and value-type filtering.
Imports System.Runtime.Serialization
Imports Braretix.Shared.Bindings
Imports Braretix.Shared.Collections
Imports Braretix.Shared.Expressions
Imports Braretix.Shared.Json
Imports Braretix.Shared.Properties
Imports Braretix.Shared.Serialization.Xml
Imports Newtonsoft.Json.Linq

''' <summary>The rules of part 012 (Braretix.Shared) that the other parts rest on.</summary>
Public Class SharedTests

#Region " Bindings "

    ''' <summary>
    ''' Adds no members; the binding tests create their bindings through it.
    ''' </summary>
    Private Class TestBindingManager
        Inherits BindingManager
    End Class

    ''' <summary>A plain binding source holding one value.</summary>
    Private Class ValueSource
        Implements IBindingSource

        ''' <summary>
        ''' Last value set; starts as Nothing until the first assignment.
        ''' </summary>
        Private m_Value As Object
        ''' <summary>
        ''' Bindings attached through AddBinding; IsBound and IsInSync are both derived from this
        ''' list.
        ''' </summary>
        Private ReadOnly m_Bindings As New List(Of IBinding)

        Public ReadOnly Property ValueType As Type Implements IBindingSource.ValueType
            Get
                ' Always Integer, whatever the held value is, to match the integer property it is
                ' bound to.
                Return GetType(Integer)
            End Get
        End Property

        Public Property Value As Object Implements IBindingSource.Value
            Get
                Return m_Value
            End Get
            Set(value As Object)
                ' The old value is kept so the event carries both. The event fires on every set,
                ' even when the value is unchanged.
                Dim oldValue As Object = m_Value
                m_Value = value
                RaiseEvent ValueChanged(Me, New BindingSourceValueChangedEventArgs(Me, oldValue, value))
            End Set
        End Property

        Public ReadOnly Property IsBound As Boolean Implements IBindingSource.IsBound
            Get
                ' True as soon as one binding is attached.
                Return m_Bindings.Count <> 0
            End Get
        End Property

        Public ReadOnly Property IsInSync As Boolean Implements IBindingSource.IsInSync
            Get
                ' All over an empty list gives True, so an unbound source counts as in sync.
                Return m_Bindings.All(Function(b) b.IsInSync)
            End Get
        End Property

        Public ReadOnly Property Bindings As IEnumerable(Of IBinding) Implements IBindingSource.Bindings
            Get
                Return m_Bindings
            End Get
        End Property

        Public Event ValueChanged As EventHandler(Of BindingSourceValueChangedEventArgs) Implements IBindingSource.ValueChanged
        Public Event BindingAdded As IBindingSource.BindingAddedEventHandler Implements IBindingSource.BindingAdded
        Public Event BindingRemoved As IBindingSource.BindingRemovedEventHandler Implements IBindingSource.BindingRemoved
        Public Event IsInSyncChanged As IBindingSource.IsInSyncChangedEventHandler Implements IBindingSource.IsInSyncChanged

        ''' <summary>
        ''' No duplicate check: adding the same binding twice stores it twice.
        ''' </summary>
        Public Sub AddBinding(binding As IBinding) Implements IBindingSource.AddBinding
            m_Bindings.Add(binding)
        End Sub

        ''' <summary>
        ''' Removes only the first match and returns False when the binding is not in the list.
        ''' </summary>
        Public Function RemoveBinding(binding As IBinding) As Boolean Implements IBindingSource.RemoveBinding
            Return m_Bindings.Remove(binding)
        End Function
    End Class

    <Fact>
    Public Sub BindingCopiesSourceChangesIntoThePropertyAndBackOnlyWhenAsked()
        Dim source As New ValueSource With {.Value = 3}
        Dim target As New GenericProperty(Of Integer)(Nothing, "Level", 0)
        Dim manager As New TestBindingManager()

        ' Default options; the binding takes the source value at once, as the next asserts show.
        Dim binding As IBinding = manager.CreateBinding(source, target, New BindingCreationOptions())

        Assert.True(target.IsBound)
        Assert.Same(binding, target.Binding)
        Assert.Equal(3, target.Value)
        Assert.True(binding.IsInSync)

        ' The setter's ValueChanged event is what carries 8 over to the property.
        source.Value = 8
        Assert.Equal(8, target.Value)

        ' The default mode follows the source only: a change of the property is not copied back.
        target.Value = 5
        Assert.Equal(8, source.Value)
        ' The property now holds 5 against the source's 8, so the binding reports that it is out
        ' of sync.
        Assert.False(binding.IsInSync)

        ' Disposing the binding also detaches it from the property.
        binding.Dispose()
        Assert.False(target.IsBound)
    End Sub

    <Fact>
    Public Sub AnUnboundBindingIsNoLongerInSync()
        Dim source As New ValueSource With {.Value = 3}
        Dim target As New GenericProperty(Of Integer)(Nothing, "Level", 0)
        Dim binding As IBinding = New TestBindingManager().CreateBinding(source, target, New BindingCreationOptions())
        Dim changes As Integer = 0
        ' Counts IsInSyncChanged events so the test can check that Unbind raises exactly one.
        AddHandler binding.IsInSyncChanged, Sub(sender, e) changes += 1

        binding.Unbind()

        Assert.False(binding.IsInSync)
        Assert.Equal(1, changes)
    End Sub

#End Region

#Region " Lists "

    <Fact>
    Public Sub RemoveAtTakesOutTheItemAtThatIndexWhenItsValueAlsoComesEarlier()
        Dim list As New PowerList(Of String)()
        list.AddRange({"a", "b", "a", "c"})
        Dim removedAt As New List(Of Integer)
        ' Records the index each Removed event reports.
        AddHandler list.Removed, Sub(sender, e) removedAt.Add(e.Index)

        ' Index 2 holds the second "a". The list must drop that one, not the equal value at index
        ' 0, and report 2.
        list.RemoveAt(2)

        Assert.Equal({"a", "b", "c"}, list.ToArray())
        Assert.Equal({2}, removedAt.ToArray())
    End Sub

#End Region

#Region " Trees "

    ''' <summary>
    ''' Tree node with a name, used to read traversal order back as text.
    ''' </summary>
    Private Class Node
        Inherits TreeNode(Of Node)

        Public ReadOnly Property Name As String

        Public Sub New(name As String, ParamArray children As Node())
            Me.Name = name
            ' Children are added in argument order, which fixes their sibling order in the
            ' traversals.
            For Each child In children
                Me.ChildNodes.Add(child)
            Next
        End Sub
    End Class

    <Fact>
    Public Sub TreeTraversalsVisitNodesInTheirOrderAndNodesKnowTheirParents()
        Dim tree As New Tree(Of Node)()
        Dim b As New Node("B", New Node("B1"), New Node("B2"))
        ' Shape: A has A1, which has A11; B has B1 and B2. Both A and B sit at the top level.
        tree.ChildNodes.Add(New Node("A", New Node("A1", New Node("A11"))))
        tree.ChildNodes.Add(b)

        ' Joins the visited nodes' names with commas so each order is checked as a single string.
        Dim names = Function(nodes As IEnumerable(Of ITreeNode(Of Node))) String.Join(",", nodes.Cast(Of Node).Select(Function(n) n.Name))

        ' Level by level: A and B, then A1, B1 and B2, then A11.
        Assert.Equal("A,B,A1,B1,B2,A11", names(New TreeBreadthFirstTraversal(Of Node)().FlattenNodes(tree)))
        Assert.Equal("A,A1,A11,B,B1,B2", names(New TreeDepthFirstTraversal(Of Node)(TreeDepthFirstTraversalMode.PreOrder).FlattenNodes(tree)))
        ' Post-order puts children before their parent: A11, A1, A, then B1, B2, B.
        Assert.Equal("A11,A1,A,B1,B2,B", names(New TreeDepthFirstTraversal(Of Node)(TreeDepthFirstTraversalMode.PostOrder).FlattenNodes(tree)))

        Dim b2 As Node = b.ChildNodes(1)
        Assert.Same(b, b2.ParentNode)
        Assert.Same(tree, b2.Tree)
        ' RootNode is the top-level node above B2, which is B itself, not the tree.
        Assert.Same(b, b2.RootNode)
        ' Removing detaches B2 from B's children and clears its parent link.
        b2.Remove()
        Assert.Equal(1, b.ChildNodes.Count)
        Assert.Null(b2.ParentNode)
    End Sub

#End Region

#Region " JSON diff "

    <Fact>
    Public Sub JsonDiffReportsMismatchesAndFollowsModeAndIgnoreRules()
        ' Against expected: size 2 vs 3, url x vs y, points [1,2] vs [1], and extra exists only in
        ' expected.
        Dim actual = JObject.Parse("{""name"":""a"",""size"":2,""url"":""x"",""points"":[1,2]}")
        Dim expected = JObject.Parse("{""name"":""a"",""size"":3,""url"":""y"",""points"":[1],""extra"":true}")

        Dim analyzer As New JsonDiffAnalyzer() With {.ObjectDiffMode = JsonDiffMode.KeysInFirstSection}
        ' The anchored pattern matches only a path of exactly url, so that mismatch is dropped.
        analyzer.Rules.Add(New JsonDiffIgnoreRule(New JsonDiffRegExPath("^url$")))
        Dim diffs As JsonDiffCollection = analyzer.Analyze(actual, expected)

        ' All mismatches come back nested under one object-level diff.
        Assert.Equal(1, diffs.Count)
        Assert.Equal(JsonDiffType.ObjectMismatch, diffs(0).DiffType)
        Dim inner = diffs(0).InnerDiffs
        ' "extra" exists only in the second section, so this mode does not report it.
        Assert.Equal({"size", "points"}, inner.Select(Function(d) DirectCast(d.Actual, JProperty).Name).ToArray())
        Assert.Equal(JsonDiffType.DataMismatch, inner(0).InnerDiffs(0).DiffType)
        ' Two levels down, from the property to the array to its item: actual's extra element 2 is
        ' reported as unexpected.
        Assert.Equal(JsonDiffType.ArrayItemUnexpected, inner(1).InnerDiffs(0).InnerDiffs(0).DiffType)

        ' With all keys compared, expected's extra key now shows up as a missing property.
        analyzer.ObjectDiffMode = JsonDiffMode.AllKeys
        Assert.Contains(analyzer.Analyze(actual, expected)(0).InnerDiffs, Function(d) d.DiffType = JsonDiffType.ObjectPropertyMissing)
        ' A deep clone has the same content, so nothing is reported.
        Assert.Empty(analyzer.Analyze(actual, actual.DeepClone()))
    End Sub

    <Fact>
    Public Sub WritingAValueAtAPathThatAlreadyHoldsOneReplacesIt()
        Dim body = JObject.Parse("{""alarm"":{""event-detection-enable"":true,""limit"":2}}")

        ' The path is split on backslashes into nested keys.
        JsonTools.WriteElementValueFromPath(body, "alarm\event-detection-enable", False)

        Assert.False(body("alarm")("event-detection-enable").Value(Of Boolean)())
        ' Only the addressed key changes; its sibling keeps 2.
        Assert.Equal(2, body("alarm")("limit").Value(Of Integer)())
    End Sub

#End Region

#Region " Expressions "

    <Fact>
    Public Sub JavaScriptExpressionsResolveWithParametersAndReportErrors()
        Dim engine As New JavaScriptExpressionEngine()
        Dim params As New ExpressionParameterCollection()
        params.Add("x", 3)

        ' With x = 3: 1 + 2 * 3 = 7. Converted because the engine's result type is not fixed here.
        Assert.Equal(7.0, Convert.ToDouble(New Expression("1 + 2 * x").Resolve(engine.Resolver, params)))
        ' Incomplete text must fail to resolve; any exception type passes.
        Assert.ThrowsAny(Of Exception)(Function() New Expression("1 +").Resolve(engine.Resolver))
    End Sub

#End Region

#Region " Object write/read "

    Public Enum Colour
        Red
        ''' <summary>
        ''' A value that is not the default index, so the round trip must keep the number 5.
        ''' </summary>
        Green = 5
    End Enum

    <Serializable>
    Public Class Item
        Public Name As String
        Public Count As Integer
        Public Ratio As Double
        Public Shade As Colour
        Public Values As Integer()
        ''' <summary>
        ''' Pointing back up to the root makes the graph cyclic.
        ''' </summary>
        Public Parent As Item
        Public Children As New List(Of Item)
        ''' <summary>
        ''' Left as Nothing so the round trip must bring back a null field.
        ''' </summary>
        Public Nothingness As Object
    End Class

    <Fact>
    Public Sub XmlFormatterRoundTripKeepsValuesAndSharedReferences()
        Dim root As New Item With {.Name = "root", .Count = 4, .Ratio = 1.5, .Shade = Colour.Green, .Values = {1, 2, 3}}
        Dim child As New Item With {.Name = "child", .Parent = root}
        root.Children.Add(child)

        Dim formatter As New XmlFormatter(False)
        Dim copy As Item
        Using stream As New MemoryStream()
            formatter.Serialize(stream, root)
            ' Rewound so deserialization reads from the start of what was written.
            stream.Position = 0
            copy = DirectCast(formatter.Deserialize(stream), Item)
        End Using

        Assert.Equal("root", copy.Name)
        Assert.Equal(4, copy.Count)
        Assert.Equal(1.5, copy.Ratio)
        Assert.Equal(Colour.Green, copy.Shade)
        Assert.Equal({1, 2, 3}, copy.Values)
        Assert.Null(copy.Nothingness)
        Assert.Equal(1, copy.Children.Count)
        Assert.Equal("child", copy.Children(0).Name)
        ' Same, not Equal: the child's parent must be the restored root object itself, not a
        ' second copy.
        Assert.Same(copy, copy.Children(0).Parent)
    End Sub

#End Region

#Region " Properties "

    <Fact>
    Public Sub ListOfEnumValuesReadsBackFromXml()
        Dim days As New GenericProperty(Of List(Of DayOfWeek))(Nothing, "Days", New List(Of DayOfWeek) From {DayOfWeek.Monday, DayOfWeek.Friday})
        Dim document As New Xml.XmlDocument()
        Dim root As Xml.XmlNode = document.AppendChild(document.CreateElement("Root"))
        ObjectPropertyXmlHelper.WriteToXmlNode(days, root, Nothing)

        ' Starts with an empty list, so the two days can only come from the XML.
        Dim copy As New GenericProperty(Of List(Of DayOfWeek))(Nothing, "Days", New List(Of DayOfWeek))
        ObjectPropertyXmlHelper.ReadFromXmlNode(copy, root, False, Nothing)

        Assert.Equal(New DayOfWeek() {DayOfWeek.Monday, DayOfWeek.Friday}, copy.Value.ToArray())
    End Sub

    <Fact>
    Public Sub ItemOfUniqueNamesCollectionCanChangeTheCaseOfItsName()
        Dim items As New ObjectPropertyContainerCollection(Of Component) With {.EnsureNamesUnique = True}
        Dim pump As New Component("Pump")
        items.Add(pump)
        items.Add(New Component("Fan"))

        ' A case-only change of its own name is allowed even though names must be unique.
        pump.Name.Value = "PUMP"
        Assert.Equal("PUMP", pump.Name.Value)
        ' "fan" differs from "Fan" only in case, so it clashes and the old name stays.
        Assert.Throws(Of ArgumentException)(Sub() pump.Name.Value = "fan")
    End Sub

    <Fact>
    Public Sub RelationCollectionCountsEachRelationOnce()
        Dim width As New ExpressionFormulaProperty(Of Integer)(Me, "Width")
        Dim relations As New ExpressionPropertyRelationCollection()
        Dim toLength As New ExpressionPropertyRelation(width, "Length")
        relations.Add(toLength)
        relations.Add(New ExpressionPropertyRelation(width, "Height"))
        ' Adding the same relation object again leaves the count unchanged; the Height relation is
        ' a separate entry.
        relations.Add(toLength)

        Assert.Equal(2, relations.Count)
    End Sub

    <Fact>
    Public Sub EnumMemberNameRefusesNothingAsItRefusesEmptyText()
        Dim member As New Braretix.Gpl.Model.Configuration.Variables.VariableEnumMember("Low", 0)

        ' The setter throws and keeps the previous name.
        Assert.Throws(Of ArgumentException)(Sub() member.Name.Value = Nothing)
        Assert.Equal("Low", member.Name.Value)
    End Sub

    <Fact>
    Public Sub PropertiesHoldingTextAreCollectedByTheirValueType()
        Dim pump As New Component("Pump")

        ' Keeps only the properties whose value type is String; for a component, the test expects
        ' Name alone.
        Dim texts = pump.Properties.ToCollectionOfValueType(Of String)()

        Assert.Equal({"Name"}, texts.Cast(Of ObjectProperty)().Select(Function(p) p.Name).ToArray())
    End Sub

#End Region

End Class
