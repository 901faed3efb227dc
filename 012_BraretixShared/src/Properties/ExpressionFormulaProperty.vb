' Hosts a typed property whose value can come from an expression formula. Setting Expression or
' ExpressionHandler resolves at once when both are present: the handler computes a value, which is
' written with an internal flag raised so the SetValue override keeps the formula, while any other
' write to the value clears it. Resolution runs inside a RecursionScope on a per-instance monitor
' and is refused once the depth passes a clamped threshold. Failures are stored in
' ExpressionException, announced through ExpressionResolveException and the owner container, then
' rethrown. Serialize and Deserialize carry only the expression text, under the element name plus
' "Expression".
Imports System.ComponentModel
Imports System.ComponentModel.Design
Imports System.Runtime.Serialization

Imports Braretix.Shared.Expressions
Imports Braretix.Shared.Collections
Imports Braretix.Shared.Properties
Imports Braretix.Shared.ObjectRead.Xml
Imports Braretix.Shared.ObjectWrite.Xml
Imports Braretix.Shared.Runtime
Imports Braretix.Shared.Serialization

Namespace Properties
    <ObjectXmlReader(GetType(ExpressionFormulaPropertyXmlReader))>
    <ObjectXmlWriter(GetType(ExpressionFormulaPropertyXmlWriter))>
    Public Class ExpressionFormulaProperty(Of T)
        Inherits GenericProperty(Of T)
        Implements IExpressionFormulaProperty

#Region "Private Constants"
        ''' <summary>
        ''' ResolveExpression refuses a pass once the monitor depth is greater than this threshold;
        ''' the default of 0 is the lowest value the setter allows.
        ''' </summary>
        Private Const DefaultResolutionRecursionThreshold As Integer = 0
        Private Const MinResolutionRecursionThreshold As Integer = 0
        Private Const MaxResolutionRecursionThreshold As Integer = 100
#End Region

#Region "Private Members"
        ''' <summary>
        ''' True only while ResolveExpression or ForceResolvedValue writes the value, so the
        ''' SetValue override can tell those writes from outside ones and keep the expression.
        ''' </summary>
        Private m_InternallySettingValue As Boolean

        Private m_Expression As IExpression
        Private m_ExpressionHandler As IExpressionPropertyHandler

        ''' <summary>
        ''' Set to Unresolved when the expression changes or a value is forced, and to Resolved
        ''' after every resolution attempt, failed ones included.
        ''' </summary>
        Private m_ExpressionResolutionStatus As PropertyExpressionResolutionStatus
        ''' <summary>
        ''' Last parse or resolve failure; cleared by a successful resolution or by a new
        ''' expression, and read by IsExpressionInError.
        ''' </summary>
        Private m_ExpressionException As Exception

        ''' <summary>
        ''' One monitor per instance, so nested ResolveExpression calls on this property, such as a
        ''' handler re-entering it, add to the same depth count.
        ''' </summary>
        Private m_ResolutionRecursionMonitor As New RecursionMonitor
        Private m_ResolutionRecursionThreshold As Integer = DefaultResolutionRecursionThreshold
#End Region

#Region "Public Properties"
#Region "Base Implementations"
        Public Overrides ReadOnly Property Name() As String Implements IExpressionFormulaProperty.Name
            Get
                Return MyBase.Name
            End Get
        End Property
#End Region

#Region "IExpressionFormulaProperty Interface"
        Private Property IExpressionFormulaProperty_Value() As Object Implements IExpressionFormulaProperty.Value
            Get
                Return Me.Value
            End Get
            Set(value As Object)
                ' CType converts to T before the typed setter runs; a value that cannot be
                ' converted throws here.
                Me.Value = CType(value, T)
            End Set
        End Property
#End Region

#Region "IExpressionProperty Interface"
        ''' <summary>This is thhe actual expression formula object.</summary>
        Public Property Expression() As IExpression Implements IExpressionProperty.Expression
            Get
                Return m_Expression
            End Get
            Set(value As IExpression)
                ' Reference comparison: reassigning the same instance does nothing and raises no
                ' event.
                If Not value Is m_Expression Then
                    Dim oldExpression As IExpression = m_Expression
                    m_Expression = value

                    ' Status and error are reset before resolving, so an expression set to Nothing
                    ' ends Unresolved with no error.
                    m_ExpressionResolutionStatus = PropertyExpressionResolutionStatus.Unresolved
                    m_ExpressionException = Nothing

                    ' Errors are swallowed here because ResolveExpression has already stored the
                    ' exception and raised ExpressionResolveException; the assignment itself still
                    ' succeeds.
                    If Not Expression Is Nothing AndAlso Not ExpressionHandler Is Nothing Then
                        Try
                            ResolveExpression()
                        Catch ex As Exception
                        End Try
                    End If

                    ' Raised after resolution, so listeners already see the newly computed value.
                    OnExpressionChanged(oldExpression, m_Expression)
                End If
            End Set
        End Property

        Public Property ExpressionHandler() As IExpressionPropertyHandler Implements IExpressionProperty.ExpressionHandler
            Get
                Return m_ExpressionHandler
            End Get
            Set(value As IExpressionPropertyHandler)
                ' Unlike the Expression setter, the status and stored error are not reset before
                ' resolving with the new handler.
                If Not value Is m_ExpressionHandler Then
                    Dim oldHandler = m_ExpressionHandler
                    m_ExpressionHandler = value

                    If Not Expression Is Nothing AndAlso Not ExpressionHandler Is Nothing Then
                        Try
                            ResolveExpression()
                        Catch ex As Exception
                        End Try
                    End If

                    OnExpressionHandlerChanged(oldHandler, m_ExpressionHandler)
                End If
            End Set
        End Property

        ''' <summary>This is thhe actual expression formula resolve status.</summary>
        Private ReadOnly Property ExpressionResolutionStatus() As PropertyExpressionResolutionStatus Implements IExpressionFormulaProperty.ExpressionResolutionStatus
            Get
                Return m_ExpressionResolutionStatus
            End Get
        End Property

        ''' <summary>This is the actual expression exceptions (Parsing and Resolution).</summary>
        Private ReadOnly Property ExpressionException() As Exception Implements IExpressionProperty.ExpressionException
            Get
                Return m_ExpressionException
            End Get
        End Property

        ''' <summary>This is the determines if the property has an error (Exceptions).</summary>
        Private ReadOnly Property IsExpressionInError() As Boolean Implements IExpressionProperty.IsExpressionInError
            Get
                ' True after a failed resolution until a successful one or a new expression clears
                ' the stored exception.
                Return Not ExpressionException Is Nothing
            End Get
        End Property
#End Region

#Region "Additional Functionalities"
        Public Property ResolutionRecursionThreshold() As Integer
            Get
                Return m_ResolutionRecursionThreshold
            End Get
            Set(value As Integer)
                ' Clamped to 0..100: for example 250 is stored as 100 and -5 as 0.
                m_ResolutionRecursionThreshold = Math.Max(
                    Math.Min(value, MaxResolutionRecursionThreshold), MinResolutionRecursionThreshold)
            End Set
        End Property
#End Region
#End Region

#Region "Events"
#Region "IExpressionFormula Interface Events"
        Event ExpressionChanged(sender As Object, e As PropertyExpressionChangedEventArgs) _
            Implements IExpressionProperty.ExpressionChanged

        Event ExpressionHandlerChanged(sender As Object, e As PropertyExpressionHandlerChangedEventArgs) _
            Implements IExpressionProperty.ExpressionHandlerChanged

        Event ExpressionResolveException(sender As Object, e As PropertyExpressionResolveExceptionEventArgs) _
            Implements IExpressionFormulaProperty.ExpressionResolveException
#End Region
#End Region

#Region "Constructors"
        Public Sub New(owner As Object, name As String)
            MyBase.New(owner, name)
        End Sub

        Public Sub New(owner As Object, name As String, value As T)
            MyBase.New(owner, name, value)
        End Sub

        ''' <summary>
        ''' The expression goes straight to the field: no handler can be set yet, so no resolution
        ''' and no ExpressionChanged event happen here.
        ''' </summary>
        Public Sub New(owner As Object, name As String, value As T, expression As IExpression)
            MyBase.New(owner, name, value)

            m_Expression = expression
        End Sub
#End Region

#Region "Serialize/Deserialize Overrides"
        Public Overrides Sub Serialize(info As SerializationInfo)
            MyBase.Serialize(info)

            ' Only non-empty text is written; the key is the XmlElementNameAttribute name when
            ' present, otherwise Name, plus "Expression", so a property named Width gives
            ' WidthExpression.
            If Not Expression Is Nothing AndAlso Not String.IsNullOrEmpty(Expression.Text) Then
                Dim elementName As String = Me.Name
                If Me.HasAttribute(Of XmlElementNameAttribute) Then
                    elementName = Me.GetAttribute(Of XmlElementNameAttribute).Name
                End If

                info.AddValue(elementName & "Expression", Expression.Text)
            End If
        End Sub

        Public Overrides Sub Deserialize(info As SerializationInfo)
            MyBase.Deserialize(info)

            Dim elementName As String = Me.Name
            If Me.HasAttribute(Of XmlElementNameAttribute) Then
                elementName = Me.GetAttribute(Of XmlElementNameAttribute).Name
            End If

            Dim expressionText As String = String.Empty
            If SerializationTools.TryGetElementInSerializationInfo(info, elementName & "Expression", expressionText, String.Empty) _
                AndAlso Not String.IsNullOrEmpty(expressionText) Then
                ' Written to the field, bypassing the setter, so nothing is resolved, no event is
                ' raised and the status is untouched; a missing or empty entry keeps the current
                ' expression.
                Me.m_Expression = New Expression(expressionText)
            End If
        End Sub
#End Region

#Region "Methods"
#Region "Base Version"
        Protected Overridable Sub OnExpressionChanged(oldExpression As IExpression, newExpression As IExpression)
            Dim e As New PropertyExpressionChangedEventArgs(Me, oldExpression, newExpression)

            RaiseEvent ExpressionChanged(Me, e)

            If TypeOf Owner Is IExpressionPropertyContainer Then
                DirectCast(Owner, IExpressionPropertyContainer).NotifyPropertyExpressionChanged(e)
            End If
        End Sub

        Protected Overridable Sub OnExpressionHandlerChanged(oldHandler As IExpressionPropertyHandler, newHandler As IExpressionPropertyHandler)
            Dim e As New PropertyExpressionHandlerChangedEventArgs(Me, oldHandler, newHandler)

            RaiseEvent ExpressionHandlerChanged(Me, e)

            If TypeOf Owner Is IExpressionPropertyContainer Then
                DirectCast(Owner, IExpressionPropertyContainer).NotifyPropertyExpressionHandlerChanged(e)
            End If
        End Sub

        Protected Overridable Sub OnResolveException(exception As Exception)
            Dim e As New PropertyExpressionResolveExceptionEventArgs(Me, exception)

            RaiseEvent ExpressionResolveException(Me, e)

            ' Resolve failures go to owners implementing IExpressionFormulaPropertyContainer, a
            ' different interface from the one the two change notifications use.
            If TypeOf Owner Is IExpressionFormulaPropertyContainer Then
                DirectCast(Owner, IExpressionFormulaPropertyContainer).NotifyPropertyExpressionResolveException(e)
            End If
        End Sub
#End Region

#Region "Additional Functionalities"

#Region "Force Resolve Value (Cache Value)"
        ''' <summary>
        ''' Writes a value through the base setter while keeping the expression, then marks the
        ''' status Unresolved in Finally, even if the base setter throws, so the value acts as a
        ''' cached result until the next resolution.
        ''' </summary>
        Public Overridable Sub ForceResolvedValue(value As Object)
            Try
                m_InternallySettingValue = True
                MyBase.SetValue(value)
            Finally
                m_InternallySettingValue = False
                m_ExpressionResolutionStatus = PropertyExpressionResolutionStatus.Unresolved
            End Try
        End Sub
#End Region

#Region "Overriden to detects other setter (That can then reset Expression to null)"
        ''' <summary>Internally is set, it means the expression is trying to set the resolved value, so we don't set Expression to Nothing</summary>
        Protected Overrides Sub SetValue(value As Object)
            If Not m_InternallySettingValue Then
                ' An outside write drops the formula through the Expression setter, which raises
                ' ExpressionChanged with Nothing as the new expression before the value is stored;
                ' assigning 5 to a property holding a formula leaves Expression Nothing and the
                ' value 5.
                Expression = Nothing
            End If

            MyBase.SetValue(value)
        End Sub
#End Region

#Region "Expression Resolve"
        ''' <summary>
        ''' This will resolve the current assigned (Set) expression
        ''' </summary>
        ''' <remarks>
        ''' There is two usage: 
        '''     This (the ExpressionFormulaProperty) - 
        '''     The ExpressionPropertyHandler (When called this can only resolve if it's the original caller)
        ''' 
        ''' The resolution of expression cannot be concurrent (not possible otherwise).
        ''' </remarks>
        ''' <exception cref="InvalidOperationException">Throws when either the Expression object or the ExpressionHandler object is missing</exception>
        ''' <exception cref="ExpressionParseException">If there's a parse exception</exception>
        ''' <exception cref="ExpressionResolveException">If there's a resolve exception</exception>
        Public Sub ResolveExpression() Implements IExpressionFormulaProperty.ResolveExpression
            ' Using disposes the scope even when an exception leaves the method.
            Using scope As New RecursionScope(m_ResolutionRecursionMonitor)
                Try
                    ' Both InvalidOperationExceptions are thrown inside the Try, so the general
                    ' Catch below stores them and rethrows them wrapped in an
                    ' ExpressionResolveException.
                    If Expression Is Nothing Then
                        Throw New InvalidOperationException("Missing expression object.")
                    End If
                    If ExpressionHandler Is Nothing Then
                        Throw New InvalidOperationException("Missing expression handler object.")
                    End If

                    ' With a threshold of 3, depth 3 passes and depth 4 is refused; like the
                    ' checks above, this refusal is wrapped by the general Catch.
                    If scope.Monitor.RecursionDepth > ResolutionRecursionThreshold Then
                        Throw New InvalidOperationException("Circular resolution detected.")
                    End If

                    ' The handler receives this property and returns the computed value; if it
                    ' resolves this property again, that nested call counts against the same
                    ' monitor.
                    Dim resolvedValue As Object = ExpressionHandler.Resolve(Me)

                    Try
                        m_InternallySettingValue = True
                        ' Assigned through the ObjectProperty view with the flag raised, so the
                        ' SetValue override treats it as an internal write and keeps the
                        ' expression.
                        DirectCast(Me, ObjectProperty).Value = resolvedValue
                    Finally
                        m_InternallySettingValue = False
                    End Try

                    ' Reached only on success, clearing any earlier failure.
                    m_ExpressionException = Nothing
                Catch parseException As ExpressionParseException
                    ' Parse and resolve exceptions are stored and rethrown unchanged with Throw,
                    ' keeping their stack trace.
                    m_ExpressionException = parseException

                    OnResolveException(parseException)

                    Throw
                Catch resolveException As ExpressionResolveException
                    m_ExpressionException = resolveException

                    OnResolveException(resolveException)

                    Throw
                Catch ex As Exception
                    ' Any other exception is wrapped: the event gets the original exception, while
                    ' the field and the caller get the wrapper.
                    m_ExpressionException = New ExpressionResolveException(Expression, ex.Message, ex)

                    OnResolveException(ex)

                    Throw m_ExpressionException
                Finally
                    ' Set on success and failure alike, so Resolved only means an attempt was
                    ' made; IsExpressionInError tells how it ended.
                    m_ExpressionResolutionStatus = PropertyExpressionResolutionStatus.Resolved
                End Try
            End Using
        End Sub
#End Region
#End Region
#End Region
    End Class
End Namespace
