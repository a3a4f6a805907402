Imports System.ComponentModel
Imports System.Reflection
Imports ComponentOwl.Samples
''' <summary>
''' Sample that shows how to display semi-transparent image on background.
''' </summary>
<ToolboxItem(False)> _
<SampleControl("Background Image", "Other features", "How to display semi-transparent image on background.", SampleOptions.None)> _
Friend NotInheritable Class BackgroundImageSampleControl
    Inherits SampleControl
#Region "Fields"
    ''' <summary>
    ''' Must match the embedded resource name, which is the root namespace plus the file name.
    ''' Otherwise GetManifestResourceStream returns Nothing and loading the image fails.
    ''' </summary>
    Private Const PathImage As String = "ComponentOwl.BetterListView.Samples.VB.background.png"
#End Region

#Region "Constructor"
    Public Sub New()
        ' Create BetterListView and populate with the items.
        Dim listView = New BetterListView()
        ' Keeps the list from redrawing for every item and property set until EndUpdate.
        listView.BeginUpdate()

        ' Load and set image using embedded resources.
        listView.BackgroundImage = Image.FromStream(Assembly.GetExecutingAssembly().GetManifestResourceStream(PathImage), False, True)

        ' We also change view to details, to make more background visible.
        listView.View = BetterListViewView.Details

        ' Generate some text that will overlapping image.
        listView.Items.Add("groundnut oil")
        ' Image.FromStream keeps reading from the stream for the image's lifetime, so the stream
        ' above is left open rather than disposed.
        listView.Items.Add("1 tsp mustard seeds")
        listView.Items.Add("20 curry leaves ")
        listView.Items.Add("6 shallots, finely sliced")
        listView.Items.Add("4 garlic cloves, finely sliced")
        listView.Items.Add("1 x 2.5cm piece of ginger, finely sliced")
        listView.Items.Add("1 green chilli, finely sliced")
        listView.Items.Add("1 tbsp chilli powder")
        listView.Items.Add("1 tsp turmeric")
        listView.Items.Add("750g firm white fish cut into chunks")
        listView.Items.Add("1 x 400ml tin coconut milk")
        listView.Items.Add("1 x 400g tin of chopped tomatoes")
        listView.Items.Add("chopped coriander, basmati rice and naan bread")
        listView.AutoSizeItemsInDetailsView = True
        listView.Font = WinFormsUtils.CreateFont(12)
        listView.View = BetterListViewView.Details
        listView.EndUpdate()

        ' Show BetterListView in the SampleControl and use additional options provided by samples library
        Me.SetControls(listView, Nothing, New BackgroundImageOptionsControl(listView))
    End Sub
#End Region
End Class
