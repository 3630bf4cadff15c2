' A BindingList whose bound controls can sort it by any property. ApplySortCore sorts the stored
' items in place with PropertyComparer, records the state the base class reports, then raises
' Reset so views redraw.
Imports System
Imports System.Collections.Generic
Imports System.ComponentModel

Public NotInheritable Class SortableBindingList(Of T)
	Inherits BindingList(Of T)

	Public Sub New()
	End Sub

	Public Sub New(list As ICollection(Of T))
		' The collection must also implement IList(Of T), or this cast throws.
		MyBase.New(CType(list, IList(Of T)))
	End Sub

	Public Sub New(list As IList(Of T))
		MyBase.New(list)
	End Sub

	Private _isSorted As Boolean
	Private _sortDirection As ListSortDirection
	Private _sortProperty As PropertyDescriptor

	Protected Overrides ReadOnly Property SupportsSortingCore() As Boolean
		Get
			Return True
		End Get
	End Property

	Protected Overrides ReadOnly Property SortDirectionCore() As ListSortDirection
		Get
			Return _sortDirection
		End Get
	End Property

	Protected Overrides ReadOnly Property SortPropertyCore() As PropertyDescriptor
		Get
			Return _sortProperty
		End Get
	End Property

	Protected Overrides Sub ApplySortCore(prop As PropertyDescriptor, direction As ListSortDirection)

		' Sorting works only when the stored list is a List(Of T), which is the case for the
		' parameterless constructor. Any other list is left as is, and IsSorted becomes False.
		Dim itemsList As List(Of T) = TryCast(Items, List(Of T))
		If itemsList IsNot Nothing Then
			Dim propertyComparer As New PropertyComparer(Of T)(prop.Name, direction)
			itemsList.Sort(propertyComparer)
			_isSorted = True
			_sortDirection = direction
			_sortProperty = prop
		Else
			_isSorted = False
		End If

		' Reset is raised even when nothing was sorted.
		OnListChanged(New ListChangedEventArgs(ListChangedType.Reset, -1))
	End Sub

	Protected Overrides ReadOnly Property IsSortedCore() As Boolean
		Get
			Return _isSorted
		End Get
	End Property

	Protected Overrides Sub RemoveSortCore()
		' Only the flag is cleared; items keep their sorted order.
		_isSorted = False
	End Sub
End Class
