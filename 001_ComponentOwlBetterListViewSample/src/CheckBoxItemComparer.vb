''' <summary>
''' Puts checked items before unchecked ones; items of the same check state keep the order of the
''' sort columns.
''' </summary>
Friend NotInheritable Class CheckBoxItemComparer
	Inherits BetterListViewItemComparer

	Public Overrides Function Compare(itemA As BetterListViewItem, itemB As BetterListViewItem) As Integer
		Dim checkOrder As Integer = itemB.Checked.CompareTo(itemA.Checked)
		If checkOrder <> 0 Then
			Return checkOrder
		End If

		Return MyBase.Compare(itemA, itemB)
	End Function

End Class
