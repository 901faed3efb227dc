' Describes how a late-bound object is created or updated. First a main method, "Add" by default,
' is called on a parent object with positional arguments. Then a set of members, either property
' sets or method calls, is applied to the new object. A separate Properties bag holds named
' values, starting with LocationName. AddTo and Update apply the members, optionally inside a
' transaction on the owning entity's LnsNetwork. They tolerate failures of members flagged
' ContinuesInCaseError or reported as warnings by the object server. When the whole operation
' fails they cancel the transaction, or commit it if ContinuesInCaseError is set. CopyTo and Clone
' copy this configuration onto another instance, possibly for another owner.
Imports RALNEZO.Network.Data.Lon.Lns
Imports ADxRt
Imports System.Reflection
Imports System.Runtime.InteropServices
Imports System.ComponentModel
Imports Braretix.Shared.Runtime

Namespace Lon.Lns

    Public Class LnsObjectCreationInfo
        Implements IDisposable

#Region "Class private and protected members"

        Private m_ProcessingName As String
        ''' <summary>
        ''' Owner entity; its Network supplies the transaction and its ObjectServer classifies COM
        ''' errors as warnings, so Nothing disables both.
        ''' </summary>
        Private m_Entity As Entity
        Private m_MainMethodName As String = "Add"
        ''' <summary>
        ''' Arguments of the main method, keyed by name; their values are passed positionally in the
        ''' order this dictionary enumerates them.
        ''' </summary>
        Private m_MainMethodArguments As New ObjectPropertyDictionary
        ''' <summary>
        ''' Members applied to the object after it is created, keyed by member name, so registering
        ''' a name again replaces the earlier entry.
        ''' </summary>
        Private m_NewObjectMembers As New ObjectPropertyDictionary
        ''' <summary>
        ''' Only takes effect when an owner entity is set, because the network comes from that
        ''' entity.
        ''' </summary>
        Private m_WithTransaction As Boolean = True
        ''' <summary>
        ''' Object-level flag: when the whole operation fails, commit instead of cancel and return
        ''' without rethrowing; it applies only if a transaction was started.
        ''' </summary>
        Private m_ContinuesInCaseError As Boolean = False
        ''' <summary>
        ''' Method called on the parent object after a failed AddTo whose main method had already
        ''' produced an object; an empty name skips that step.
        ''' </summary>
        Private m_CancelMethodName As String = String.Empty
        Private m_CancelMethodArguments As Object() = Nothing
        Private m_Properties As New ObjectPropertyDictionary
        Private m_DisposedValue As Boolean = False
#End Region

#Region "Class public properties"

        Public ReadOnly Property ProcessingName As String
            Get
                Return m_ProcessingName
            End Get
        End Property

        Public ReadOnly Property Properties As ObjectPropertyDictionary
            Get
                Return m_Properties
            End Get
        End Property

        Protected ReadOnly Property Entity As Entity
            Get
                Return m_Entity
            End Get
        End Property

        Public Property MainMethodName As String
            Get
                Return m_MainMethodName
            End Get
            Set(ByVal value As String)
                m_MainMethodName = value
            End Set
        End Property

        Protected ReadOnly Property MainMethodArguments As ObjectPropertyDictionary
            Get
                Return m_MainMethodArguments
            End Get
        End Property

        Protected ReadOnly Property NewObjectMembers As ObjectPropertyDictionary
            Get
                Return m_NewObjectMembers
            End Get
        End Property

        Public Property CancelMethodName As String
            Get
                Return m_CancelMethodName
            End Get
            Set(ByVal value As String)
                m_CancelMethodName = value
            End Set
        End Property

        Public Property CancelMethodArguments As Object()
            Get
                Return m_CancelMethodArguments
            End Get
            Set(ByVal value As Object())
                m_CancelMethodArguments = value
            End Set
        End Property

        Public Property ContinuesInCaseError As Boolean
            Get
                Return m_ContinuesInCaseError
            End Get
            Set(ByVal value As Boolean)
                m_ContinuesInCaseError = value
            End Set
        End Property

        Public Property WithTransaction As Boolean
            Get
                Return m_WithTransaction
            End Get
            Set(ByVal value As Boolean)
                m_WithTransaction = value
            End Set
        End Property

        ''' <summary>
        ''' Backed by the entry the constructor adds; Dispose and CopyTo clear Properties, and
        ''' CopyTo refills it from the source.
        ''' </summary>
        Friend Property LocationName As String
            Get
                Return Properties("LocationName").Value
            End Get
            Set(ByVal value As String)
                Properties("LocationName").Value = value
            End Set
        End Property

#End Region

#Region "Class public and protected events"

        ''' <summary>
        ''' Raised only through NotifyProcessChanged, which goes through the overridable
        ''' OnProcessingEvent.
        ''' </summary>
        Public Event ProcessingEvent(ByVal sender As Object, ByVal e As ProcessingEventArgs)
#End Region

#Region "Class constructors"

        Public Sub New(ByVal owner As Entity, ByVal name As String)
            m_Entity = owner
            m_ProcessingName = name
            ' Every instance starts with a LocationName entry whose value is an empty string and
            ' which has no arguments.
            AddProperty("LocationName", String.Empty, Nothing)
        End Sub


#End Region

#Region "Class Disposable implementation"


        ' IDisposable
        Protected Overridable Overloads Sub Dispose(ByVal disposing As Boolean)
            ' The dictionaries are cleared at most once; the flag is set even when called with
            ' disposing False.
            If Not Me.m_DisposedValue Then
                If disposing Then
                    Me.MainMethodArguments.Clear()
                    Me.NewObjectMembers.Clear()
                    Me.Properties.Clear()
                End If
            End If
            Me.m_DisposedValue = True
        End Sub

#Region " IDisposable Support "

        Public Overloads Sub Dispose() Implements IDisposable.Dispose
            Dispose(True)
            GC.SuppressFinalize(Me)
        End Sub

#End Region


#End Region

#Region "Class public and protected methods"

        ''' <summary>
        ''' Returns Nothing when there are no arguments, which InvokeMember treats as a
        ''' parameterless call. With two arguments, counter is 1 and the array has two slots filled
        ''' in enumeration order.
        ''' </summary>
        Public Function GetMainMethodArguments() As Object()
            Dim counter As Integer = Me.MainMethodArguments.Count - 1

            If counter >= 0 Then
                Dim result(counter) As Object
                Dim index As Integer = 0
                For Each param As ObjectProperty In MainMethodArguments.Values
                    result(index) = param.Value
                    index += 1
                Next
                Return result
            End If

            Return Nothing
        End Function


        ''' <summary>
        ''' Builds readable text for a member call. For a property set, the last argument is the
        ''' value and any earlier ones are index arguments. For example, SetProperty on "Item" with
        ''' args {3, "x"} gives "Setting the property Item(3) to x".
        ''' </summary>
        Private Function GetMemberDisplayName(ByVal flag As BindingFlags, ByVal memberName As String, ByVal args As Object()) As String
            If args IsNot Nothing Then
                Dim argsArray As Object()

                If flag = BindingFlags.SetProperty Then
                    Select Case args.Length
                        Case 1
                            Return String.Format("Setting the property {0} to {1}", memberName, GetArgumentDisplayName(args))

                        Case 0
                            Return String.Format("Setting the property {0}", memberName)

                        Case Else
                            argsArray = CType(args.Clone, Object())
                            ' Trims the copy to its first Length - 1 elements, dropping the value
                            ' so only the index arguments remain.
                            ReDim Preserve argsArray(args.Length - 2)

                            Return String.Format("Setting the property {0}({1}) to {2}", memberName,
                                                 GetArgumentDisplayName(argsArray),
                                                 GetArgumentDisplayName(New Object() {args(args.Length - 1)}))
                    End Select
                End If

                ' Reached for any flag other than SetProperty, including SetProperty with no
                ' special case.
                Return String.Format("Calling the method {0}({1})", memberName, GetArgumentDisplayName(args))
            Else
                If flag = BindingFlags.SetProperty Then
                    Return String.Format("Setting the property {0}", memberName)
                Else
                    Return String.Format("Calling the method {0}", memberName)
                End If
            End If
        End Function

        ''' <summary>
        ''' Adds a LNS object collection item to the LNS object collection.
        ''' </summary>
        ''' <param name="lnsObject">The LNS object to which to add the LNS object</param>
        ''' <remarks>
        ''' This method calls the Add method of the LNS collection and then iterates over the NewObjectMembers 
        ''' collection to set the default property value to the object.
        ''' </remarks>
        ''' <returns>
        ''' The newly created LNS object
        ''' </returns>
        Friend Overridable Function AddTo(ByVal lnsObject As Object) As Object
            ' A missing parent object yields Nothing without starting a transaction.
            If lnsObject Is Nothing Then Return Nothing

            Dim result As Object = Nothing
            Dim transactionStarted As Boolean

            Dim useTransaction As Boolean = Me.WithTransaction AndAlso Me.Entity IsNot Nothing

            Try
                If useTransaction Then
                    DirectCast(Entity.Network, LnsNetwork).StartTransaction()
                    ' Records that this call owns the transaction, so only this call commits or
                    ' cancels it.
                    transactionStarted = True
                End If


                Try
                    Dim args As Object() = Me.GetMainMethodArguments()
                    ' The main method's return value is taken as the new object, and the members
                    ' below are applied to it.
                    result = lnsObject.GetType.InvokeMember(MainMethodName, BindingFlags.InvokeMethod, Nothing, lnsObject, args)

                    For Each member As ObjectProperty In NewObjectMembers().Values
                        Try
                            ' Arguments are rebuilt per member, so a property set gets its index
                            ' arguments plus the current value.
                            args = Me.GetSetPropertyArguments(member)
                            Dim memberDispName As String = Me.GetMemberDisplayName(member.BindingFlag, member.Name, args)

                            result.GetType.InvokeMember(member.Name, member.BindingFlag, Nothing, result, args)
                        Catch ex As COMException
                            ' A COM error that the object server classifies as a warning is only
                            ' logged, whatever the member's own flag says.
                            If (Entity IsNot Nothing) AndAlso DirectCast(Entity.ObjectServer, LnsObjectServer).IsWarningMessage(ex) Then
                                ErrorManager.LogError(ex)
                            Else
                                If Not member.ContinuesInCaseError Then
                                    Throw
                                Else
                                    ErrorManager.LogError(ex)
                                End If
                            End If
                        Catch ex As Exception
                            ' Other failures stop the whole operation unless this member tolerates
                            ' errors, in which case it is logged and the loop continues.
                            If Not member.ContinuesInCaseError Then
                                Throw
                            Else
                                ErrorManager.LogError(ex)
                            End If
                        End Try

                    Next

                Catch ex As Exception
                    Throw
                End Try

                If transactionStarted Then
                    DirectCast(Entity.Network, LnsNetwork).CommitTransaction()
                End If

                Return result

            Catch ex As Exception
                ErrorManager.LogError(ex)
                If transactionStarted Then
                    ' Default path cancels the transaction; with ContinuesInCaseError the partial
                    ' work is committed and the possibly half-configured object is returned with
                    ' no exception.
                    If Not Me.ContinuesInCaseError Then
                        DirectCast(Entity.Network, LnsNetwork).CancelTransaction()
                    Else
                        DirectCast(Entity.Network, LnsNetwork).CommitTransaction()

                        Return result
                    End If
                End If
                ' Without a transaction, or after cancelling it, the cancel method undoes the
                ' creation, but only if the main method had returned an object.
                If Not String.IsNullOrEmpty(Me.CancelMethodName) AndAlso result IsNot Nothing Then
                    Try
                        ' The cancel method gets CancelMethodArguments as stored, and a failure
                        ' here propagates in place of the original exception.
                        lnsObject.GetType.InvokeMember(Me.CancelMethodName, BindingFlags.InvokeMethod, Nothing, lnsObject, Me.CancelMethodArguments)

                    Catch cancelException As Exception
                        Throw
                    End Try
                End If
                ' The original exception is rethrown even when ContinuesInCaseError is set, if no
                ' transaction was started.
                Throw
            End Try
        End Function


        ''' <summary>
        ''' Joins each argument's ToString with ", ", falling back to a late-bound Name when
        ''' ToString throws. An item is skipped if both fail or yield an empty string. For example,
        ''' {1, "a"} gives "1, a", a Nothing element is skipped, and a Nothing array gives an empty
        ''' string.
        ''' </summary>
        Private Function GetArgumentDisplayName(ByVal objects As Object()) As String
            If objects Is Nothing Then Return String.Empty

            Try
                Dim result As String = String.Empty
                Dim argName As String

                For Each obj As Object In objects
                    argName = String.Empty

                    Try
                        argName = obj.ToString
                    Catch ex As Exception
                        Try
                            argName = obj.Name
                        Catch
                            Continue For
                        End Try
                    End Try

                    If Not String.IsNullOrEmpty(argName) Then
                        ' The separator is added only once something is already in the result.
                        result &= IIf(String.IsNullOrEmpty(result), "", ", ") & argName
                    End If
                Next

                Return result
            Catch
                Return String.Empty
            End Try
        End Function

        ''' <summary>
        ''' Applies the same member list to an existing object, with the same per-member error
        ''' handling as AddTo. It calls no main method and no cancel method.
        ''' </summary>
        Friend Overridable Sub Update(ByVal lnsObject As Object)
            If lnsObject Is Nothing Then Return

            Dim transactionStarted As Boolean
            Dim currentProperty As ObjectProperty

            Dim useTransaction As Boolean = Me.WithTransaction AndAlso Me.Entity IsNot Nothing

            Try
                If useTransaction Then
                    DirectCast(Entity.Network, LnsNetwork).StartTransaction()
                    transactionStarted = True
                End If

                Try
                    For Each member As ObjectProperty In NewObjectMembers().Values
                        currentProperty = member
                        Try
                            Dim args As Object() = Me.GetSetPropertyArguments(currentProperty)
                            Dim memberDispName As String = Me.GetMemberDisplayName(currentProperty.BindingFlag, currentProperty.Name, args)
                            lnsObject.GetType.InvokeMember(currentProperty.Name, currentProperty.BindingFlag, Nothing, lnsObject, args)
                        Catch ex As COMException
                            If (Entity IsNot Nothing) AndAlso DirectCast(Entity.ObjectServer, LnsObjectServer).IsWarningMessage(ex) Then
                                ErrorManager.LogError(ex)
                            Else
                                If Not currentProperty.ContinuesInCaseError Then
                                    Throw
                                Else
                                    ErrorManager.LogError(ex)
                                End If
                            End If
                        Catch ex As Exception
                            If Not currentProperty.ContinuesInCaseError Then
                                Throw
                            Else
                                ErrorManager.LogError(ex)
                            End If
                        End Try
                    Next

                Catch ex As Exception
                    Throw
                End Try

                If transactionStarted Then
                    DirectCast(Entity.Network, LnsNetwork).CommitTransaction()
                End If
            Catch ex As Exception
                ' Logs through the background-only channel, unlike AddTo.
                ErrorManager.LogErrorBackgroundOnly(ex)
                If transactionStarted Then
                    If Not Me.ContinuesInCaseError Then
                        DirectCast(Entity.Network, LnsNetwork).CancelTransaction()
                    Else
                        ' With ContinuesInCaseError the partial changes are committed and the
                        ' error is swallowed.
                        DirectCast(Entity.Network, LnsNetwork).CommitTransaction()

                        Return
                    End If
                End If
                Throw
            End Try
        End Sub

        ''' <summary>
        ''' Builds the argument array for one member. For a property set, the stored index arguments
        ''' are copied and the value appended: Arguments {2} with Value "on" gives {2, "on"}, and no
        ''' Arguments gives {"on"}. Other flags get a copy of Arguments, or Nothing when there are
        ''' none.
        ''' </summary>
        Private Function GetSetPropertyArguments(ByVal [property] As ObjectProperty) As Object()
            If [property].Arguments IsNot Nothing Then
                ' Cloning keeps the member's stored Arguments unchanged when the value is
                ' appended.
                Dim result As Object() = DirectCast([property].Arguments.Clone, Object())

                Select Case [property].BindingFlag
                    Case BindingFlags.SetProperty
                        ' Grows the array by one slot, which takes the value as the last argument.
                        ReDim Preserve result(result.Length)
                        result(result.Length - 1) = [property].Value
                End Select

                Return result

            Else
                Select Case [property].BindingFlag
                    Case BindingFlags.SetProperty
                        Return New Object() {[property].Value}
                End Select
            End If

            Return Nothing
        End Function

        Public Sub AddNewObjectProperty(ByVal name As String, ByVal initialValue As Object, ByVal arguments As Object())
            AddNewObjectMember(New ObjectProperty(name, initialValue, arguments))
        End Sub


        Public Sub AddNewObjectProperty(ByVal name As String, ByVal arguments() As Object, ByVal linkedPropertyOwner As Object,
                                        ByVal linkedPropertyName As String, ByVal linkedPropertyArguments() As Object)
            ' Registers a member whose value is taken from a property of another object instead of
            ' a fixed initial value.
            Me.AddNewObjectMember(New ObjectProperty(name, arguments, linkedPropertyOwner, linkedPropertyName, linkedPropertyArguments))
        End Sub

        Public Sub AddNewObjectProperty(ByVal name As String, ByVal arguments() As Object, ByVal linkedPropertyOwner As Object,
                                        ByVal linkedPropertyName As String, ByVal linkedPropertyArguments() As Object, ByVal bindingFlag As BindingFlags)
            Me.AddNewObjectMember(New ObjectProperty(name, arguments, linkedPropertyOwner, linkedPropertyName, linkedPropertyArguments, bindingFlag))
        End Sub


        ''' <summary>
        ''' Registers a method call on the new object; ParamArray lets callers list the arguments
        ''' inline.
        ''' </summary>
        Public Sub AddNewObjectMethod(ByVal name As String, ByVal ParamArray arguments() As Object)
            Me.AddNewObjectMember(New ObjectProperty(name, arguments, System.Reflection.BindingFlags.InvokeMethod))
        End Sub

        ''' <summary>
        ''' Remove-then-add means the last registration of a name wins.
        ''' </summary>
        Public Sub AddNewObjectMember(ByVal value As ObjectProperty)
            If Me.NewObjectMembers.ContainsKey(value.Name) Then
                Me.NewObjectMembers.Remove(value.Name)
            End If

            Me.NewObjectMembers.Add(value.Name, value)
        End Sub

        ''' <summary>
        ''' Uses Add directly, without the remove step used for members and Properties, so a
        ''' repeated name does not replace the earlier argument.
        ''' </summary>
        Public Sub AddMainMethodArgument(ByVal name As String, ByVal value As Object)
            Me.MainMethodArguments.Add(name, New ObjectProperty(name, value, Nothing))
        End Sub

        Public Sub AddMainMethodArgument(ByVal name As String, ByVal linkedPropertyOwner As Object,
                                         ByVal linkedPropertyName As String, ByVal linkedPropertyArguments As Object())
            Me.MainMethodArguments.Add(name, New ObjectProperty(name, Nothing, linkedPropertyOwner, linkedPropertyName, linkedPropertyArguments))
        End Sub

        Public Sub AddProperty(ByVal name As String, ByVal initialValue As Object, ByVal arguments As Object())
            AddProperty(New ObjectProperty(name, initialValue, arguments))
        End Sub


        Public Sub AddProperty(ByVal name As String, ByVal arguments() As Object, ByVal linkedPropertyOwner As Object,
                               ByVal linkedPropertyName As String, ByVal linkedPropertyArguments() As Object)
            Me.AddProperty(New ObjectProperty(name, arguments, linkedPropertyOwner, linkedPropertyName, linkedPropertyArguments))
        End Sub


        Public Sub AddProperty(ByVal value As ObjectProperty)
            If Me.Properties.ContainsKey(value.Name) Then
                Me.Properties.Remove(value.Name)
            End If

            Me.Properties.Add(value.Name, value)
        End Sub


        ''' <summary>
        ''' Overwrites the target's configuration. Main arguments are copied as plain name and value
        ''' pairs using their current Value, so linked arguments are not recreated as linked.
        ''' Members and properties are cloned, while the cancel-argument array is shared by
        ''' reference.
        ''' </summary>
        Public Overridable Overloads Sub CopyTo(ByVal info As LnsObjectCreationInfo)
            Dim newMember As ObjectProperty

            info.MainMethodName = Me.MainMethodName

            info.MainMethodArguments.Clear()

            For Each arg As ObjectProperty In Me.MainMethodArguments.Values
                info.AddMainMethodArgument(arg.Name, arg.Value)
            Next

            info.NewObjectMembers.Clear()

            For Each member As ObjectProperty In Me.NewObjectMembers.Values
                newMember = member.Clone()
                info.AddNewObjectMember(newMember)
            Next

            info.Properties.Clear()

            For Each prop As ObjectProperty In Me.Properties.Values
                ' Added without AddProperty, which is fine because the target's Properties was
                ' cleared just above.
                info.Properties.Add(prop.Name, prop.Clone)
            Next

            info.WithTransaction = m_WithTransaction
            info.CancelMethodArguments = m_CancelMethodArguments
            info.CancelMethodName = m_CancelMethodName
            info.ContinuesInCaseError = m_ContinuesInCaseError
        End Sub

        ''' <summary>
        ''' Keeps the same owner entity.
        ''' </summary>
        Public Overridable Overloads Function Clone() As LnsObjectCreationInfo
            Return Clone(Me.Entity)
        End Function

        ''' <summary>
        ''' The constructor's LocationName entry is cleared and replaced by CopyTo with a clone of
        ''' this instance's entry.
        ''' </summary>
        Public Overridable Overloads Function Clone(ByVal owner As Entity) As LnsObjectCreationInfo
            Dim result As New LnsObjectCreationInfo(owner, ProcessingName)
            Me.CopyTo(result)

            Return result
        End Function


        Protected Overridable Sub OnProcessingEvent(ByVal e As ProcessingEventArgs)
            RaiseEvent ProcessingEvent(Me, e)
        End Sub
        Public Sub NotifyProcessChanged(ByVal e As ProcessingEventArgs)
            Me.OnProcessingEvent(e)
        End Sub

#End Region


    End Class

End Namespace
