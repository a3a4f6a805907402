Namespace Global.ComponentOwl.Samples

	''' <summary>
	''' How the sample browser treats a sample; the flags are combined with Or.
	''' </summary>
	<Flags>
	Public Enum SampleOptions
		None = 0
		IsPrintable = 1
		DoubleBuffering = 2
		VisualStyles = 4
		ShowOptions = 8
		RestoreStateOnSelectionChange = 16
		RestoreViewOnSelectionChange = 32
		DetailedTabs = 64
		DetailedWorkaround = 128
		DetailedTabsAndRenderers = 256
		RequiresMono = 512
		RequiresLicense = 1024
	End Enum

End Namespace
