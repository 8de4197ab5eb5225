Imports System.ComponentModel
Imports System.IO

Imports Ralvaria.Models
Imports Ralvaria.Utilities

''' <summary>
''' Form that runs a stored SQL query and shows the result in the details grid. It offers search, a
''' date filter on Timestamp, CSV export and a manual refresh, and it reloads itself when a
''' list-change notification concerns the record it was opened for.
''' </summary>
Public Class frmDetailsReport
    Private m_sTitle As String = "Details Report"
    Private m_sQuery As String = "SELECT * FROM users"
    ''' <summary>
    ''' Record type, record ID and map view ID are written into the persist string. The record type
    ''' and ID also decide which list notifications in ListUpdatedHandler trigger a reload.
    ''' </summary>
    Private m_RecordType As MapViewObjectData.RecordType
    Private m_RecordID As Integer
    Private m_MapViewID As Integer

    Private m_db As cDb = Nothing
    Private m_columns As List(Of DetailColumnInformation) = Nothing
    Private m_sharedAPI As XPEAPIAndDatabaseInterface = Nothing
    Private _dataSet As New DataSet

    ''' <summary>
    ''' All arguments are copied before the form loads. The query itself only runs in the Load
    ''' handler, so SetTitle here shows the count of a binding source that has not been filled yet.
    ''' </summary>
    Sub New(detailArguments As DetailReportArguments, db As cDb, api As XPEAPIAndDatabaseInterface)

        ' This call is required by the designer.
        InitializeComponent()

        ' Add any initialization after the InitializeComponent() call.
        m_sTitle = detailArguments.Title
        m_sQuery = detailArguments.Query
        m_RecordID = detailArguments.RecordID
        m_RecordType = detailArguments.RecordType
        m_MapViewID = detailArguments.MapViewID
        m_columns = detailArguments.Columns
        m_sharedAPI = api

        m_db = db
        SetTitle()

    End Sub

    Protected Overrides Function GetPersistString() As String
        ' Appends comma-separated numbers to the base string: the record type (via Val), the
        ' record ID and the map view ID. For example, type 2, record 15 and map view 3 give the
        ' base string followed by ",2,15,3".
        Return MyBase.GetPersistString() + "," + Val(m_RecordType).ToString() + "," + m_RecordID.ToString() + "," + m_MapViewID.ToString()
    End Function


    ''' <summary>
    ''' The search starts just after the current cell and reads row by row. From the last column it
    ''' moves to column 0 of the next row. From the last cell of the last row it restarts at 0,0.
    ''' With 5 columns and the current cell at row 3, column 4, the search starts at row 4, column
    ''' 0.
    ''' </summary>
    Private Sub AdvancedDataGridViewSearchToolBar1_Search(ByVal sender As Object, ByVal e As Zuby.ADGV.AdvancedDataGridViewSearchToolBarSearchEventArgs) Handles AdvancedDataGridViewSearchToolBar1.Search
        Dim bWrap As Boolean = True
        Dim startColumn As Integer = 0
        Dim startRow As Integer = 0
        If Not e.FromBegin AndAlso adgvDetails.CurrentCell IsNot Nothing Then
            Dim bCurrentCellAdjusted As Boolean = (adgvDetails.CurrentCell.ColumnIndex + 1 >= adgvDetails.ColumnCount)
            Dim bCurrentRowAdjusted As Boolean = (adgvDetails.CurrentCell.RowIndex + 1 >= adgvDetails.RowCount)

            If bCurrentCellAdjusted AndAlso bCurrentRowAdjusted Then
                startColumn = 0
                startRow = 0
            Else
                startColumn = If(bCurrentCellAdjusted, (0), (adgvDetails.CurrentCell.ColumnIndex + 1))
                startRow = adgvDetails.CurrentCell.RowIndex + If(bCurrentCellAdjusted, 1, 0)
            End If
        End If

        ' Passes the chosen column's name, or Nothing when no column is selected in the toolbar.
        Dim cell As DataGridViewCell = adgvDetails.FindCell(e.ValueToSearch, If(e.ColumnToSearch IsNot Nothing, e.ColumnToSearch.Name, Nothing), startRow, startColumn, e.WholeWord, e.CaseSensitive)

        If cell Is Nothing Then
            ' bWrap is always True, so a miss after the current cell is retried once from the
            ' top-left cell.
            If bWrap Then
                cell = adgvDetails.FindCell(e.ValueToSearch, If(e.ColumnToSearch IsNot Nothing, e.ColumnToSearch.Name, Nothing), 0, 0, e.WholeWord, e.CaseSensitive)
            End If
        End If

        If cell IsNot Nothing Then
            adgvDetails.CurrentCell = cell
        End If
    End Sub

    Private Sub SetTitle()
        Me.Text = 
               m_sTitle +
               " - Total Records: " + bindingSource_main.List.Count.ToString
    End Sub

    ''' <summary>
    ''' Refreshes the record count in the title after each load, filter or edit that raises
    ''' ListChanged on the binding source.
    ''' </summary>
    Private Sub bindingSource_main_ListChanged(sender As Object, e As ListChangedEventArgs) Handles bindingSource_main.ListChanged
        SetTitle()
    End Sub

    Private Sub frmDetailsReport_Load(sender As Object, e As EventArgs) Handles MyBase.Load
        adgvDetails.SetDoubleBuffered()

        ' The grid is bound before LoadDataSet. Its columns are therefore generated when the
        ' binding source gets data, and the toolbar and Timestamp setup in LoadDataSet depend on
        ' those columns.
        adgvDetails.DataSource = bindingSource_main
        LoadDataSet()

    End Sub

    ''' <summary>
    ''' Execute the query stored locally and bind the resulting data set to the details grid
    '''
    ''' </summary>
    Private Sub LoadDataSet()

        ' Temp table with the raw data we load from the DB
        Dim rawDetailsDataTable As DataTable = Nothing

        Dim sError As String = ""
        Try
            ' If the query throws, or returns Nothing so that setting TableName throws, the
            ' exception text and sError are shown and the form closes without binding anything.
            rawDetailsDataTable = m_db.GetDataTableBySQL(m_sQuery, Nothing, Nothing, sError)
            rawDetailsDataTable.TableName = "Details"
        Catch ex As Exception
            MessageBox.Show(ex.Message + vbNewLine + sError)
            Me.Close()
            Exit Sub
        End Try

        ' Correct the incorrect time data
        If rawDetailsDataTable.Columns.Contains("Timestamp") Then
            ' Rebuilds Timestamp as a DateTime column: rename the original, add a typed column and
            ' copy each row's value across, which converts it on assignment, then drop the
            ' original. The new column is appended, so Id, Timestamp, Name becomes Id, Name,
            ' Timestamp.
            rawDetailsDataTable.Columns("Timestamp").ColumnName = "Timestamp_Old"
            Dim dateColumn As DataColumn = New DataColumn("Timestamp")
            dateColumn.DataType = GetType(DateTime)
            rawDetailsDataTable.Columns.Add(dateColumn)
            For Each row As DataRow In rawDetailsDataTable.Rows
                row("Timestamp") = row("Timestamp_Old")
            Next
            rawDetailsDataTable.Columns.Remove("Timestamp_Old")
        End If

        ' On refresh the DataSet still holds the previous "Details" table, and adding a second
        ' table with that name would fail, so the old one is cleared first.
        _dataSet.Tables.Clear()
        _dataSet.Tables.Add(rawDetailsDataTable)

        ' Setting the data source to Nothing first forces the binding source to rebind to the new
        ' table even though the DataSet object is the same.
        bindingSource_main.DataSource = Nothing
        bindingSource_main.DataSource = _dataSet
        bindingSource_main.DataMember = "Details"

        ' Gives the search toolbar the columns generated for the new data, so its column choice
        ' matches the current grid.
        AdvancedDataGridViewSearchToolBar1.SetColumns(adgvDetails.Columns)


        ' Columns.Item returns Nothing when no column has this name, so the date filter and sort
        ' are set up only for results that contain Timestamp.
        If adgvDetails.Columns.Item("Timestamp") IsNot Nothing Then
            adgvDetails.Columns.Item("Timestamp").ValueType = GetType(DateTime)
            adgvDetails.SetFilterDateAndTimeEnabled(adgvDetails.Columns.Item("Timestamp"), True)
            adgvDetails.CleanSort(adgvDetails.Columns.Item("Timestamp"))
        End If

    End Sub

    Private Sub tsbSave_Click(sender As Object, e As EventArgs) Handles tsbSave.Click
        SaveFileDialog1.Title = "Save TypeOf CSV"
        SaveFileDialog1.Filter = "CSV Files(*.CSV)|*.CSV| All files (*.*)|*.*"

        If (SaveFileDialog1.ShowDialog() = System.Windows.Forms.DialogResult.OK) Then
            ' The Boolean result is ignored; ExportGridDataToCSV shows its own error message.
            ExportGridDataToCSV(SaveFileDialog1.FileName, adgvDetails)
        End If

    End Sub

    Private Sub tsbRefresh_Click(sender As Object, e As EventArgs) Handles tsbRefresh.Click
        LoadDataSet()
    End Sub

    ''' <summary>
    ''' Writes the header texts unquoted and comma-separated, then one line per grid row. Each
    ''' non-null value is quoted with inner quotes doubled, so He said "hi" becomes "He said
    ''' ""hi""". A null cell leaves an empty field. A comma follows every cell except those in the
    ''' column with the last index.
    ''' </summary>
    Public Function ExportGridDataToCSV(sFile As String, dgv As DataGridView) As Boolean

        Dim result As Boolean

        Dim myStream As StreamWriter = Nothing

        Try
            myStream = New StreamWriter(sFile)

            ''''Write column name

            For Each column As DataGridViewColumn In dgv.Columns
                If (column.Index = dgv.Columns.Count - 1) Then
                    myStream.WriteLine(column.HeaderText)
                Else
                    myStream.Write(column.HeaderText + ",")
                End If
            Next


            ''''Start Writing Rows
            If (dgv.Rows.Count > 0) Then
                For Each row As DataGridViewRow In dgv.Rows
                    For Each cel As DataGridViewCell In row.Cells
                        If (cel.Value IsNot Nothing) Then
                            myStream.Write("""" + cel.Value.ToString().Replace("""", """""") + """")
                        End If

                        If (cel.OwningColumn.Index <> dgv.Columns.Count - 1) Then
                            myStream.Write(",")
                        End If

                    Next

                    myStream.Write(vbNewLine)
                Next

            End If

            ' The stream is closed on success; Finally also disposes it on the error path, so the
            ' file handle is released either way.
            myStream.Close()

            result = True

        Catch myEx As Exception


            MsgBox("Error Creating .csv File: " + myEx.Message)
            result = False
        Finally
            If myStream IsNot Nothing Then myStream.Dispose()
        End Try

        Return result



    End Function

#Region "Update Handlers"


    ''' <summary>
    ''' With a handler attached, DataGridView does not show its default error dialog, and this
    ''' handler ignores conversion and formatting errors.
    ''' </summary>
    Private Sub adgvDetails_DataError(sender As Object, e As DataGridViewDataErrorEventArgs) Handles adgvDetails.DataError

    End Sub

    ''' <summary>
    ''' Delegate used to handle processing of the modified list variables
    ''' </summary>
    ''' <param name="sList"></param>
    ''' <param name="iCount"></param>
    ''' <param name="lstInserted"></param>
    ''' <param name="lstupdated"></param>
    ''' <param name="lstRemoved"></param>
    Public Delegate Sub ListUpdatedHandlerDelegate(ByVal sList As String, ByVal iCount As Integer, ByVal lstInserted As List(Of Integer), ByVal lstupdated As List(Of Integer), ByVal lstRemoved As List(Of Integer))


    ''' <summary>
    ''' Catch control for recieving cross-threaded updates
    ''' </summary>
    ''' <param name="sList"></param>
    ''' <param name="iCount"></param>
    ''' <param name="lstInserted"></param>
    ''' <param name="lstupdated"></param>
    ''' <param name="lstRemoved"></param>
    Public Sub ListUpdatedHandler(ByVal sList As String, ByVal iCount As Integer, ByVal lstInserted As List(Of Integer), ByVal lstupdated As List(Of Integer), ByVal lstRemoved As List(Of Integer))

        ' Notifications may come from another thread. BeginInvoke queues the same call with the
        ' same arguments on the UI thread and returns without waiting.
        If Me.InvokeRequired Then
            Me.BeginInvoke(New ListUpdatedHandlerDelegate(AddressOf ListUpdatedHandler), New Object() {sList, iCount, lstInserted, lstupdated, lstRemoved})
        Else

            Dim bRefresh As Boolean = False

            ' Detail Report
            If Me.m_RecordType = MapViewObjectData.RecordType.Zone Then

                ' A record ID of -1 means the report is not tied to one zone, so any change to the
                ' zones list reloads it. Otherwise only an update to this zone's ID does.
                If sList = "zones" Then

                    ' Requires an update on any add/delete/change
                    If m_RecordID = -1 Then

                        bRefresh = True

                    Else

                        If lstupdated.Contains(m_RecordID) Then

                            bRefresh = True

                        End If

                    End If

                    If lstRemoved.Contains(m_RecordID) Then
                    End If


                ElseIf sList = "users_last_zone" Then

                    ' Requires an update on any add/delete/change
                    If m_RecordID = -1 Then

                        bRefresh = True

                    Else

                        ' Check to see if there have been any changes to users last zone
                        For Each userId In lstupdated.Concat(lstInserted)

                            ' Each updated or inserted user's last-zone record is read from the
                            ' database. The loop stops at the first user whose current zone is
                            ' this zone, so later lookups are skipped.
                            Dim lastZone = m_sharedAPI.GetRecordFromDB(Of UserLastZoneData)(userId, "")

                            If lastZone IsNot Nothing AndAlso lastZone.current_zone_id = m_RecordID Then
                                bRefresh = True
                                Exit For
                            End If
                        Next

                    End If


                End If

            ElseIf Me.m_RecordType = MapViewObjectData.RecordType.User Then


                ' For user reports, an insert or update in muster_activities whose ID equals this
                ' record's ID triggers a reload.
                If sList = "muster_activities" Then

                    If lstupdated.Contains(m_RecordID) OrElse lstInserted.Contains(m_RecordID) Then
                        bRefresh = True
                    End If

                End If

            ElseIf Me.m_RecordType = MapViewObjectData.RecordType.Summary Then


                Select Case sList
                    Case "map_view_summaries"

                        If lstupdated.Contains(m_RecordID) Then
                            bRefresh = True
                        End If

                        If lstRemoved.Contains(m_RecordID) Then
                        End If


                End Select

                ' Any list whose name appears in the query text triggers a reload, matched
                ' case-insensitively as a substring. For example, "MUSTER_ACTIVITIES" matches
                ' "SELECT * FROM muster_activities".
                If m_sQuery.ToLower.Contains(sList.ToLower) Then
                    bRefresh = True
                End If

            End If

            ' Runs on the UI thread, so LoadDataSet can rebind the grid directly.
            If bRefresh Then
                LoadDataSet()
            End If


        End If

    End Sub


#End Region
End Class
