' Builds the owner-drawing sample: an OwnerDrawBetterListView in Details view with two columns,
' two groups and four items. These are arranged so the index-based overrides of that class land on
' the second column, the second group and items 1 to 3.
Imports System.ComponentModel
Imports System.Windows.Forms
Imports ComponentOwl.Samples

''' <summary>
''' Sample control demonstrating ownerdraw.
''' </summary>
<ToolboxItem(False)>
<SampleControl("Owner Drawing", "Other features", "Custom drawing on every part of the control or adjusting existing drawing.")>
Friend NotInheritable Class OwnerDrawSampleControl
  Inherits SampleControl


  ''' <summary>
  ''' Initializes a new instance of the <see cref="OwnerDrawSampleControl" /> class.
  ''' </summary>
  Public Sub New()
    MyBase.New(640, 512, False)

    Dim betterListView As BetterListView = New OwnerDrawBetterListView()
    ' BeginUpdate and EndUpdate bracket all the setup, so the list is laid out and redrawn once
    ' rather than after each change.
    betterListView.BeginUpdate()
    betterListView.Columns.AddRange(New BetterListViewColumnHeader() {New BetterListViewColumnHeader("Normal column header", 256), New BetterListViewColumnHeader("Owner-drawn column header", 256)})
    betterListView.Columns(1).AlignHorizontal = TextAlignmentHorizontal.Center
    betterListView.Groups.AddRange(New BetterListViewGroup() {New BetterListViewGroup("Normal group"), New BetterListViewGroup("Owner-drawn group")})
    betterListView.Items.AddRange(New BetterListViewItem() {New BetterListViewItem("Normal item"), New BetterListViewItem("Owner-drawn item (overlay image)"), New BetterListViewItem("Owner-drawn item (custom text)"), New BetterListViewItem("Owner-drawn item (custom background)")})
    ' Items 0 and 1 go to the normal group and items 2 and 3 to the owner-drawn group. Their list
    ' indices match the ones the drawing overrides test.
    betterListView.Groups(0).Items.AddRange(New BetterListViewItem() {betterListView.Items(0), betterListView.Items(1)})
    betterListView.Groups(1).Items.AddRange(New BetterListViewItem() {betterListView.Items(2), betterListView.Items(3)})
    betterListView.ShowGroups = True
    betterListView.View = BetterListViewView.Details
    betterListView.EndUpdate()
    SetControls(betterListView, Nothing, Nothing)
  End Sub

End Class
