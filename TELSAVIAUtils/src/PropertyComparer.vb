' Compares two items of T by the value of one public property, found once by name through
' reflection, in the given direction. Descending order comes from swapping the arguments passed to
' the default comparer, not from negating its result.
Imports System.Collections.Generic
Imports System.ComponentModel
Imports System.Reflection
Public NotInheritable Class PropertyComparer(Of T)
	Implements IComparer(Of T)

	Private _property As PropertyInfo
	Private _sortDirection As ListSortDirection

	Public Sub New(sortProperty As String, sortDirection As ListSortDirection)

		' The name must match a public property of T, or Compare cannot read values.
		_property = GetType(T).GetProperty(sortProperty)
		_sortDirection = sortDirection
	End Sub

	Public Function Compare(x As T, y As T) As Integer Implements IComparer(Of T).Compare

		Dim returnValue As Integer
		Dim valueOfX As Object = _property.GetValue(x, Nothing)
		Dim valueOfY As Object = _property.GetValue(y, Nothing)

		If _sortDirection = ListSortDirection.Ascending Then
			' Comparer.Default places Nothing before any value, so ascending puts Nothing first.
			returnValue = System.Collections.Comparer.[Default].[Compare](valueOfX, valueOfY)
		Else
			returnValue = System.Collections.Comparer.[Default].[Compare](valueOfY, valueOfX)
		End If

		Return returnValue
	End Function
End Class
