Namespace Global.ComponentOwl.Samples

	''' <summary>
	''' Starts the sample browser.
	''' </summary>
	Friend Module Program

		''' <summary>
		''' Windows Forms drag and drop, clipboard and common dialogs use COM, which needs a
		''' single-threaded apartment.
		''' </summary>
		<STAThread>
		Public Sub Main()
			Application.EnableVisualStyles()
			Application.SetCompatibleTextRenderingDefault(False)
			Application.Run(New SampleBrowserForm())
		End Sub

	End Module

End Namespace
