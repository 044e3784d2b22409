''' <summary>
''' Fills lsvTable on load with one row per handed-over entry, ranked by its list position.
''' </summary>
Public Class BestScore

    ' podrobnosti o preneseni v Main.vb

    Public BestScoreDataFromMain As List(Of Main.TabEntry)

    Private Sub BestScore_Load(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles MyBase.Load
        ' If no list was assigned, the table stays empty.
        If BestScoreDataFromMain Is Nothing Then Exit Sub

        For Each Entry As Main.TabEntry In BestScoreDataFromMain
            ' Columns are one-based rank, lines, name and short date; IndexOf finds the first
            ' equal entry, so equal entries share a rank.
            Me.lsvTable.Items.Add(New ListViewItem(New String() {BestScoreDataFromMain.IndexOf(Entry) + 1, Entry.Lines, Entry.Name, Entry.Time.ToShortDateString}))
        Next
    End Sub
End Class
