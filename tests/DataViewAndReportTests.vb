Imports BrightIdeasSoftware
Imports Ralvaria.Models

''' <summary>frmMusterMapDataView and frmDetailsReport as the dashboard opens them, on the demo data.</summary>
<Collection("Program database")>
Public Class DataViewAndReportTests
    ''' <summary>
    ''' xUnit builds a new instance of this class for each test, so the constructor runs before
    ''' every test, and sharing the "Program database" collection keeps these tests from running in
    ''' parallel with the other classes in it.
    ''' </summary>
    Private ReadOnly m_sync As Ralvaria.DatabaseSyncClient.cDatabaseSync

    Public Sub New()
        m_sync = OpenDemoSync()
        ' The scans added here are what the data view later shows as 3 mustered and 5 not mustered
        ' of 8 on site; the database tests skip this step and expect 8 not mustered and 0
        ' mustered.
        AddMusterScans(m_sync.GetDatabase(""))
    End Sub

    Private Shared Function Rows(olv As ObjectListView) As String()
        ' Each row becomes its sub-item texts joined by "|", so a reader row with cells Muster
        ' Point A, 2, 0, 2 reads "Muster Point A|2|0|2" and whole lists compare as string arrays.
        Return olv.Items.Cast(Of ListViewItem).Select(Function(i) String.Join("|", i.SubItems.Cast(Of ListViewItem.ListViewSubItem).Select(Function(s) s.Text))).ToArray()
    End Function

    Private Shared Function Olv(dv As frmMusterMapDataView, sName As String) As ObjectListView
        ' The search covers nested controls and takes the first match; a name with no match fails
        ' with an index error rather than giving Nothing.
        Return CType(dv.Controls.Find(sName, True)(0), ObjectListView)
    End Function

    Private Shared Function OpenReport(dash As frmMusterDashboard, rt As MapViewObjectData.RecordType, iID As Integer) As frmDetailsReport
        ' The MapViewData is read from the private m_mapView field of the first form in
        ' g_lstMapsViewForms, so the report opens for that map view.
        dash.ShowDetails(rt, iID, CType(GetField(dash.g_lstMapsViewForms(0), "m_mapView"), MapViewData))
        ' The new report is taken to be the last entry of g_lstDetailViewForms.
        Dim report = dash.g_lstDetailViewForms.Last()
        ' Pump gets a check that the report's adgvDetails grid has rows, along with 2000, before
        ' the report is handed back, so callers read a filled grid.
        Pump(Function() CType(report.Controls("adgvDetails"), DataGridView).Rows.Count > 0, 2000)
        Return report
    End Function

    Private Shared Function Titles(dash As frmMusterDashboard) As String()
        Return dash.g_lstDetailViewForms.Select(Function(f) f.Text).ToArray()
    End Function

    <Fact>
    Public Sub DataViewListsReadersZonesAndSummariesWithTotalsLast()
        Dim dash = OpenDashboard(m_sync, 1)
        Dim dv = ShowDataView(dash, dash.g_lstMapsViewForms(0))
        ' The Total row adds up the readers above it: 2 + 1 = 3 in the second and fourth columns,
        ' and 0 + 0 = 0 in the third.
        Assert.Equal({"Muster Point A|2|0|2", "Muster Point B|1|0|1", "Total|3|0|3"}, Rows(Olv(dv, "olvMusterReaders")))
        ' Zones come in name order with Total last; 1 + 3 + 6 + 3 = 13, where Plant's 6 are the 3
        ' users of Warehouse plus the 3 of Office, so the total counts those users twice.
        Assert.Equal({"Building B Lobby|1", "Office|3", "Plant|6", "Warehouse|3", "Total|13"}, Rows(Olv(dv, "olvZones")))
        Dim summaries = Olv(dv, "olvSummaries")
        ' Mustered 3 and Not Mustered 5 add up to the 8 on site.
        Assert.Equal({"Total On Site|8", "In Plant|7", "Not Mustered|5", "Mustered|3"}, Rows(summaries))
        ' Only the Not Mustered value at index 2 is expected to be red; the Total On Site cell at
        ' index 0 must not be.
        Assert.Equal(Color.Red, summaries.Items(2).SubItems(1).BackColor)
        Assert.NotEqual(Color.Red, summaries.Items(0).SubItems(1).BackColor)
        Assert.True(dv.Controls.Find("pnlFinishMuster", True)(0).Visible)
        dash.Close()
    End Sub

    <Fact>
    Public Sub AFailingHazardSummaryReadsMinusOneAndIsNotRed()
        ' Summary 3 is the Not Mustered row, so its query now fails.
        m_sync.GetDatabase("").ExecuteNonQuery("UPDATE map_view_summaries SET query_sql='SELECT user_id FROM no_such_table' WHERE id=3")
        Dim dash = OpenDashboard(m_sync, 1)
        Dim summaries = Olv(ShowDataView(dash, dash.g_lstMapsViewForms(0)), "olvSummaries")
        ' The failed count shows as -1 and, unlike the working count of 5 in the test above, does
        ' not turn red.
        Assert.Equal("Not Mustered|-1", Rows(summaries)(2))
        Assert.NotEqual(Color.Red, summaries.Items(2).SubItems(1).BackColor)
        dash.Close()
    End Sub

    <Fact>
    Public Sub EmptyListsCollapseAndViewsWithoutMusterSiteHideFinishMuster()
        Dim dash = OpenDashboard(m_sync, 1)
        ' The second entry of the Map View menu opens another map view, which becomes
        ' g_lstMapsViewForms(1).
        MenuItem(dash, "MapViewToolStripMenuItem").DropDownItems(1).PerformClick()
        Dim dv = ShowDataView(dash, dash.g_lstMapsViewForms(1))
        Dim split = CType(dv.Controls.Find("splitContainterZonesMusterReaders", True)(0), SplitContainer)
        Assert.True(split.Panel1Collapsed)
        Assert.False(split.Panel2Collapsed)
        ' Finish Muster is hidden for this view, unlike the first map view in the test above.
        Assert.False(dv.Controls.Find("pnlFinishMuster", True)(0).Visible)
        dash.Close()
    End Sub

    <Fact>
    Public Sub DoubleClickInTheDataViewOpensTheRowsDetailsReport()
        Dim dash = OpenDashboard(m_sync, 1)
        Dim dv = ShowDataView(dash, dash.g_lstMapsViewForms(0))
        ' Each pair names a list and a row: the first reader, the Office zone (row 1), the zone
        ' Total (row 4) and the Not Mustered summary (row 2).
        For Each pair In {("olvMusterReaders", 0), ("olvZones", 1), ("olvZones", 4), ("olvSummaries", 2)}
            Dim list = Olv(dv, pair.Item1)
            list.Items(pair.Item2).Selected = True
            ' The private double-click handler is called directly with a two-click left-button
            ' event. Each row is selected first and cleared afterwards, so when olvZones is used a
            ' second time only row 4 is selected.
            CallPrivate(dv, "AnyListView_MouseDoubleClick", list, New MouseEventArgs(MouseButtons.Left, 2, 5, 5, 0))
            list.Items(pair.Item2).Selected = False
        Next
        ' The titles are checked only after Pump has seen four reports in g_lstDetailViewForms.
        Pump(Function() dash.g_lstDetailViewForms.Count = 4)
        ' The zone Total opens "All Zones" with 7 records, not 13: Warehouse 3 + Office 3 +
        ' Building B Lobby 1, since Plant's 6 are those same Warehouse and Office users. Muster
        ' Point A's 2 and Not Mustered's 5 match the counts in the lists.
        Assert.Equal({"Muster Reader Details - Total Records: 2", "Zone Details - Total Records: 3", "All Zones - Total Records: 7", "Not Mustered - Total Records: 5"}, Titles(dash))
        dash.Close()
    End Sub

    <Fact>
    Public Sub ReportColumnsFollowTheUsersPermissionsAndTimestampIsADate()
        Dim dash = OpenDashboard(m_sync, 1)
        Dim grid = CType(OpenReport(dash, MapViewObjectData.RecordType.Zone, 2).Controls("adgvDetails"), DataGridView)
        ' User 1 sees eight columns for zone 2, while user 2 below sees only four; the Timestamp
        ' cell must hold a Date value, not preformatted text.
        Assert.Equal({"Employee No", "Last Name", "First Name", "Badge No", "Department", "Reader", "Zone", "Timestamp"}, grid.Columns.Cast(Of DataGridViewColumn).Select(Function(c) c.HeaderText).ToArray())
        Assert.IsType(Of Date)(grid.Rows(0).Cells("Timestamp").Value)
        dash.Close()

        dash = OpenDashboard(m_sync, 2)
        grid = CType(OpenReport(dash, MapViewObjectData.RecordType.Zone, 2).Controls("adgvDetails"), DataGridView)
        Assert.Equal({"Last Name", "First Name", "Zone", "Timestamp"}, grid.Columns.Cast(Of DataGridViewColumn).Select(Function(c) c.HeaderText).ToArray())
        dash.Close()
    End Sub

    <Fact>
    Public Sub SearchFindsTheNextMatchAndWraps()
        Dim dash = OpenDashboard(m_sync, 1)
        Dim report = OpenReport(dash, MapViewObjectData.RecordType.Zone, 2)
        Dim grid = CType(report.Controls("adgvDetails"), DataGridView)
        Dim bar = CType(report.Controls("AdvancedDataGridViewSearchToolBar1"), ToolStrip)
        ' "Logistics" is expected in the Department column of rows 0, 1 and 2 of the Warehouse
        ' report, and the fourth Find next wraps from row 2 back to row 0.
        bar.Items.OfType(Of ToolStripTextBox).Single().Text = "Logistics"
        Dim found As New List(Of Integer)
        For i = 1 To 4
            bar.Items.Cast(Of ToolStripItem).Single(Function(b) b.Text = "Find next").PerformClick()
            found.Add(grid.CurrentCell.RowIndex)
            Assert.Equal("Department", grid.CurrentCell.OwningColumn.HeaderText)
        Next
        Assert.Equal({0, 1, 2, 0}, found)

        ' With no current cell the search starts at the first row.
        grid.CurrentCell = Nothing
        bar.Items.Cast(Of ToolStripItem).Single(Function(b) b.Text = "Find next").PerformClick()
        Assert.Equal(0, grid.CurrentCell.RowIndex)
        dash.Close()
    End Sub

    <Fact>
    Public Sub SaveWritesTheGridAsCsv()
        ' A first name containing a comma checks that the CSV keeps it in one field.
        m_sync.GetDatabase("").ExecuteNonQuery("UPDATE users SET first_name='Peter, Jr.' WHERE id=3")
        Dim dash = OpenDashboard(m_sync, 2)
        Dim report = OpenReport(dash, MapViewObjectData.RecordType.MusterReader, 1)
        Dim sFile = Path.GetTempFileName()
        Assert.True(report.ExportGridDataToCSV(sFile, CType(report.Controls("adgvDetails"), DataGridView)))
        Dim lines = File.ReadAllLines(sFile)
        ' User 2 has three permitted columns, and the file holds the header plus one line for each
        ' of Muster Point A's 2 scans.
        Assert.Equal("Last Name,First Name,Timestamp", lines(0))
        Assert.Equal(3, lines.Length)
        ' Every field is wrapped in double quotes, so "Peter, Jr." stays one value; StartsWith is
        ' used because the timestamp text follows.
        Assert.StartsWith("""Brown"",""Peter, Jr."",""", lines(1))

        ' A file that cannot be created gives the error message and False.
        Dim lstMessages As New List(Of String)
        Using New DialogAnswerer(Sub(f)
                                     lstMessages.Add(MessageText(f))
                                     f.Close()
                                 End Sub)
            ' The target lies under the temp file, which is a file and not a folder, so the path
            ' cannot be created; the dialog handler records the message and closes the dialog.
            Assert.False(report.ExportGridDataToCSV(Path.Combine(sFile, "no-such-folder", "out.csv"), CType(report.Controls("adgvDetails"), DataGridView)))
        End Using
        Assert.Contains("Error Creating .csv File", lstMessages.Single())
        dash.Close()
    End Sub

    <Fact>
    Public Sub AQueryErrorShowsItsMessageAndClosesTheReport()
        ' Summary 1 is Total On Site, so opening its details runs the broken query.
        m_sync.GetDatabase("").ExecuteNonQuery("UPDATE map_view_summaries SET query_sql='SELECT user_id FROM no_such_table' WHERE id=1")
        Dim dash = OpenDashboard(m_sync, 1)
        Dim lstMessages As New List(Of String)
        Using New DialogAnswerer(Sub(f)
                                     lstMessages.Add(MessageText(f))
                                     f.Close()
                                 End Sub)
            dash.ShowDetails(MapViewObjectData.RecordType.Summary, 1, CType(GetField(dash.g_lstMapsViewForms(0), "m_mapView"), MapViewData))
            ' The answerer stays in place until Pump sees that a dialog message has been recorded.
            Pump(Function() lstMessages.Count > 0)
        End Using
        ' A further Pump runs after the answerer is gone and before the report forms are checked
        ' for being disposed or hidden.
        Pump()
        Assert.Contains("no_such_table", lstMessages.Single())
        Assert.True(dash.g_lstDetailViewForms.All(Function(f) f.IsDisposed OrElse Not f.Visible))
        dash.Close()
    End Sub
End Class
