' Builds a list view in which selection wraps from the last item to the first and back. It holds
' an italic note item followed by two headed groups of four items each, with the default group
' header hidden.
Imports System.ComponentModel
Imports ComponentOwl.Samples
''' <summary>
''' Sample that demonstrates how to make selection endless.
''' </summary>
<ToolboxItem(False)> _
<SampleControl("Circular Selection", "Other features", "How to keep selection jumping to the first item after reaching the last item and vice versa.")> _
Friend NotInheritable Class CircularSelectionSampleControl
    Inherits SampleControl
#Region "Constructor"
    Public Sub New()
        Dim names As String()
        Dim fontNormal = WinFormsUtils.CreateFont(10)

        ' Create BetterListView and populate with the items.
        Dim listView = New BetterListView()
        listView.BeginUpdate()

        ' The note is added to the list view itself rather than to a group, so it has no visible
        ' header.
        Dim notice = New BetterListViewItem() With { _
                .Font = New Font(fontNormal, FontStyle.Italic), _
                .ForeColor = SystemColors.GrayText, _
                .Text = String.Format("NOTE:{0}Press down arrow key while the last item is focused/selected{0}or{0}up arrow key while the first item is focused/selected.", Environment.NewLine)}
        listView.Items.Add(notice)

        names = New String() {"first", "second", "third", "fourth"}
        ' Only the first two names label groups, while all four label items, giving texts such as
        ' "third item of the second group".
        For indexGroup As Integer = 0 To 1
            Dim group = New BetterListViewGroup(names(indexGroup) & " group")
            For indexItem As Integer = 0 To 3
                group.Items.Add(names(indexItem) & " item of the " & group.Header)
            Next
            listView.Groups.Add(group)
        Next
        listView.AutoSizeItemsInDetailsView = True
        listView.Font = fontNormal
        ' This is the setting the sample demonstrates: arrow keys wrap past the ends.
        listView.CircularSelection = True
        listView.ShowDefaultGroupHeader = False
        listView.ShowGroups = True
        listView.EndUpdate()

        ' Show BetterListView in the SampleControl.
        Me.SetControls(listView, Nothing, Nothing)
    End Sub
#End Region
End Class
