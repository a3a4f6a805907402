Namespace Global.ComponentOwl.Samples

	Public NotInheritable Class WinFormsUtils

		Private Sub New()
		End Sub

		''' <summary>
		''' The samples' font at its default size of 9 points.
		''' </summary>
		Public Shared Function CreateFont() As Font
			Return CreateFont(9.0F)
		End Function

		Public Shared Function CreateFont(size As Single) As Font
			Return New Font(Control.DefaultFont.FontFamily, size)
		End Function

	End Class

End Namespace
