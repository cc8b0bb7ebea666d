' Holds a window's components in a list with an optional name lookup, and one ControlContainer as
' the root. The Root setter keeps that root at index 0 of the list and flags it as the root
' container. Update and Draw forward only to the root and do nothing while it is Nothing. Clear
' empties the list and names, then resets the root.
Imports Microsoft.Xna.Framework
Imports Microsoft.Xna.Framework.Input


Partial Public Class Window
	Implements Core.IUpdatable
	Implements Engine.IDrawable
	Implements Core.IBaseComponent
	Implements Core.IBaseContainer

	Private _active As Boolean = True

	Public Property Root As ControlContainer
		Get
			Return Me._root
		End Get
		Set(value As ControlContainer)
			' The outgoing root is unflagged and removed first; assigning the same container again
			' unflags it, then reflags it and reinserts it at index 0.
			If Me._root IsNot Nothing Then _root._isRootContainer = False
			_components.Remove(_root)
			Me._root = value
			If Me._root IsNot Nothing Then _root._isRootContainer = True
			' The outgoing root leaves the list and the new one is inserted at slot 0, so the other
			' components stay and no empty entry is stored.
			If Me._root IsNot Nothing Then _components.Insert(0, _root)
		End Set
	End Property

	Public Property Active As Boolean
		Get
			Return Me._active
		End Get
		Set(value As Boolean)
			Me._active = value
		End Set
	End Property

	Public Overridable Sub InitializeComponents() Implements Core.IBaseContainer.InitializeComponents

	End Sub

	''' <summary>
	''' updates the _root component
	''' </summary>
	Public Sub Update(timeElapsed As System.Nullable(Of Double), totalTimeElapsed As System.Nullable(Of Double)) Implements Core.IUpdatable.Update
		If _root Is Nothing Then Return
		Me._root.Update(timeElapsed, totalTimeElapsed)
	End Sub

	Public Sub Draw(context As DrawContext, timeElapsed As System.Nullable(Of Double), totalTimeElapsed As System.Nullable(Of Double)) Implements Engine.IDrawable.Draw
		If _root Is Nothing Then Return
		Me._root.Draw(context, timeElapsed, totalTimeElapsed)
	End Sub

	Public Sub AddComponent(comp As Core.IBaseComponent) Implements Core.IBaseContainer.AddComponent
		If (comp Is Nothing) Then
			Return
		End If

		' Duplicate adds are ignored, so a component appears at most once in the list.
		If (_components.Contains(comp)) Then
			Return
		End If

		_components.Add(comp)
	End Sub

	Public Sub AddComponent(name As String, comp As Core.IBaseComponent) Implements Core.IBaseContainer.AddComponent
		If (comp Is Nothing) Then
			Return
		End If

		AddComponent(comp)
		' The name is mapped even if the component was already listed; an existing name is
		' overwritten, and a Nothing name throws from the dictionary.
		_names(name) = comp
	End Sub

	Public Sub Clear() Implements Core.IBaseContainer.Clear
		' The list is emptied before the root is reset, so the Root setter has nothing to remove
		' and, given Nothing, inserts nothing.
		_components.Clear()
		_names.Clear()
		Me.Root = Nothing
	End Sub

	Default Public ReadOnly Property Item(index As Integer) As Core.IBaseComponent Implements Core.IBaseContainer.Item
		Get
			Return _components(index)
		End Get
	End Property

	Public Sub RemoveComponent(comp As Core.IBaseComponent) Implements Core.IBaseContainer.RemoveComponent
		_components.Remove(comp)
	End Sub

	Public Sub RemoveComponent(name As String) Implements Core.IBaseContainer.RemoveComponent
		Dim comp As Core.IBaseComponent = Nothing
		' An unknown name is ignored; a known one drops both the name and the component.
		If _names.TryGetValue(name, comp) Then
			_names.Remove(name)
			RemoveComponent(comp)
		End If
	End Sub

	Public ReadOnly Property Components() As System.Collections.Generic.IEnumerable(Of Core.IBaseComponent) Implements Core.IBaseContainer.Components
		Get
			Return _components
		End Get
	End Property

	Private _components As New List(Of Core.IBaseComponent)
	Private _names As New Dictionary(Of String, Core.IBaseComponent)
	Private _root As ControlContainer
End Class
