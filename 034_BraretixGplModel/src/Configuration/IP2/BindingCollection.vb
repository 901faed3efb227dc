Imports Braretix.Shared.Identity
Imports Braretix.Shared.Properties
Imports System.Runtime.Serialization

Namespace Configuration.IP2
	''' <summary>
	''' BindingCollection
	''' </summary>
	<Serializable()> _
	Public Class BindingCollection
		Inherits ObjectPropertyContainerKeyedCollection(Of Binding)

#Region "Fields"

		''' <summary>
		''' Prefix used when generating new binding keys
		''' </summary>
		Private Const KeyGenerationPrefix As String = "gfx-"

#End Region

#Region "Public methods"

		''' <summary>
		''' Constructor
		''' </summary>
		Public Sub New()
			MyBase.New()
			' Keys are generated incrementally with the "gfx-" prefix. Only this constructor sets
			' the generator.
			IdentityGenerator = New IncrementalIdentityGenerator() With {.KeyPrefix = KeyGenerationPrefix}
		End Sub

		Public Sub New(info As SerializationInfo, context As StreamingContext)
			' This constructor does not set IdentityGenerator. Whatever the base constructor
			' restores is kept.
			MyBase.New(info, context)
		End Sub

		''' <summary>
		''' Get bindings associated to specified <paramref name="owner"/>
		''' </summary>
		''' <param name="owner">the owner for which bindings are searched</param>
		''' <returns>the owner's bindings</returns>
		Public Function GetBindings(owner As IBindingOwner) As List(Of Binding)
			' Every call scans the whole collection and returns a new list in collection order.
			' The list is empty when the owner has no bindings.
			Return Me.Where(Function(b As Binding) b.IsOwnedBy(owner)).ToList
		End Function

		''' <summary>
		''' Get bindings associated to specified <paramref name="owner"/>
		''' </summary>
		''' <param name="owner">the owner for which bindings are searched</param>
		''' <param name="name">the binding name</param>
		''' <returns>the owner's bindings with the given name</returns>
		Public Function GetBindings(owner As IBindingOwner, name As String) As List(Of Binding)
			' Names are compared ordinally and case-sensitively. A Nothing name matches only
			' bindings whose name value is Nothing.
			Return Me.Where(Function(b As Binding) b.IsOwnedBy(owner) AndAlso String.Equals(b.Name.Value, name)).ToList
		End Function

		''' <summary>
		''' Get bindings associated to specified <paramref name="owner"/>
		''' </summary>
		''' <param name="owner">the owner for which bindings are searched</param>
		''' <param name="bindingType">the binding type</param>
		''' <returns>the owner's bindings of the given type</returns>
		Public Function GetBindings(owner As IBindingOwner, bindingType As Type) As List(Of Binding)
			' IsAssignableFrom also accepts subclasses, so asking for a base binding type returns
			' derived bindings as well.
			Return GetBindings(owner).Where(Function(b As Binding) bindingType.IsAssignableFrom(b.GetType)).ToList
		End Function

		''' <summary>
		''' Get bindings associated to specified <paramref name="owner"/>
		''' </summary>
		''' <param name="owner">the owner for which bindings are searched</param>
		''' <param name="name">the binding name</param>
		''' <param name="bindingType">the binding type</param>
		''' <returns>the owner's bindings with the given name and type</returns>
		Public Function GetBindings(owner As IBindingOwner, name As String, bindingType As Type) As List(Of Binding)
			Return GetBindings(owner, name).Where(Function(b As Binding) bindingType.IsAssignableFrom(b.GetType)).ToList
		End Function

		''' <summary>
		''' Get bindings associated to specified <paramref name="owner"/>
		''' </summary>
		''' <typeparam name="T">binding type to return</typeparam>
		''' <param name="owner">owner for which bindings are searched</param>
		''' <returns>the owner's bindings of type <typeparamref name="T"/></returns>
		Public Function GetBindings(Of T As Binding)(owner As IBindingOwner) As List(Of T)
			' The type filter already kept only bindings assignable to T, so this Cast cannot
			' fail.
			Return GetBindings(owner, GetType(T)).Cast(Of T).ToList()
		End Function

		''' <summary>
		''' Get bindings associated to specified <paramref name="owner"/>
		''' </summary>
		''' <typeparam name="T">binding type to return</typeparam>
		''' <param name="owner">owner for which bindings are searched</param>
		''' <param name="name">the binding name</param>
		''' <returns>the owner's bindings of type <typeparamref name="T"/> with the given name</returns>
		Public Function GetBindings(Of T As Binding)(owner As IBindingOwner, name As String) As List(Of T)
			' Name and owner are filtered before type, so the Cast only sees bindings assignable
			' to T.
			Return GetBindings(owner, name, GetType(T)).Cast(Of T).ToList()
		End Function

#End Region

	End Class

End Namespace
