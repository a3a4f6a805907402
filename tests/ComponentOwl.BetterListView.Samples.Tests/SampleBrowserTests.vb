Imports ComponentOwl.BetterListView.Samples.VB
Imports ComponentOwl.Samples

' The tests share the X display and libgdiplus, which crashes when two threads draw or measure
' text at once, so they run one at a time.
<Assembly: CollectionBehavior(DisableTestParallelization:=True)>

Public Class SampleBrowserTests

	<Fact>
	Public Sub OpensEverySampleAsTheBrowserListsIt()
		Using browser As New SampleBrowserForm()
			Dim samples = SampleBrowserForm.FindSamples(GetType(SampleBrowserForm).Assembly)

			Assert.Equal(28, samples.Count)
			Assert.Equal("Overview", samples(0).Value.Title)
			Assert.Equal({"", "Main features", "Other features"}, samples.Select(Function(s) s.Value.Category).Distinct())

			Dim described As Integer = 0
			For Each sample In samples
				browser.ShowSample(sample.Key)
				Dim current As SampleControl = browser.CurrentSample
				If current.ContentControl Is Nothing Then
					described += 1
				Else
					Assert.True(current.ListView.Items.Count > 0, sample.Value.Title)
				End If
			Next
			Assert.Equal(12, described)
		End Using
	End Sub

End Class
