' Keeps the station rows of dgvStationStatus in step with station data. It writes a station's
' name, alias, description and config text into a row, colors the status cells from boolean flags,
' and blanks those cells. It also reorders rows from a semicolon-separated list and finds rows by
' identifier or by cached config text. Every method that changes the grid wraps its writes in
' ConfigurationIsBeingModifiedLock and ConfigurationIsBeingModifiedUnlock. The searches read the
' identifier and cached-config cells, so they match a row only after FillRowFromStation has filled
' those cells.
Imports System.ServiceProcess
Imports CabineTRACKHostLibrary
Imports Westwind.Utilities

Namespace CabineTRACK_Host_UI
Partial Public Class frmMain
    Inherits Form

#Region "DataGridView Linkage Station Row Management"

    ''' <summary>
    ''' A Nothing config returns before the lock is taken, so the row is left as it was and no
    ''' lock/unlock pair runs. Otherwise Tag and the identifier cell both receive config.Name, and
    ''' the searches later rely on that identifier cell.
    ''' </summary>
    Private Sub FillRowFromStation(
            row As DataGridViewRow,
            config As StationConfig
    )
        ' Check
        If config Is Nothing Then Return

        ' Lock configuration changes
        Me.ConfigurationIsBeingModifiedLock()

        ' Name
        row.Tag = config.Name
        ' Identifier
        row.Cells(Constants.GLOBAL_COLUMN_INDEX_IDENTIFIER).Value = config.Name
        ' If alias is set
        If Not String.IsNullOrEmpty(config.StationAlias) Then
            ' Alias
            row.Cells(Constants.GLOBAL_COLUMN_INDEX_ALIAS).Style.ForeColor = Color.Black
            ' A set alias is shown as black text on white.
            row.Cells(Constants.GLOBAL_COLUMN_INDEX_ALIAS).Style.BackColor = Color.White
            row.Cells(Constants.GLOBAL_COLUMN_INDEX_ALIAS).Value = config.StationAlias
        Else
            ' Alias
            row.Cells(Constants.GLOBAL_COLUMN_INDEX_ALIAS).Style.ForeColor = Color.White
            ' A missing alias inverts the colors to white on black and clears the value, so an
            ' empty alias cell stands out.
            row.Cells(Constants.GLOBAL_COLUMN_INDEX_ALIAS).Style.BackColor = Color.Black
            row.Cells(Constants.GLOBAL_COLUMN_INDEX_ALIAS).Value = Nothing
        End If
        ' Description
        row.Cells(Constants.GLOBAL_COLUMN_INDEX_DESCRIPTION).Value = config.Description
        ' Configuration object, invisible
        row.Cells(Constants.GLOBAL_COLUMN_INDEX_LINKAGESTATION_CACHED_CONFIG).Value = config.ToString()
        ' Unlock configuration changes
        Me.ConfigurationIsBeingModifiedUnlock()

    End Sub

    ''' <summary>
    ''' Only the linked-status cell is touched here. It gets empty text, so color alone shows the
    ''' state: black on lime green when linked, white on red when not.
    ''' </summary>
    Private Sub SetRowEnabledState(
            row As DataGridViewRow,
            isLinked As Boolean
    )
        ' Lock configuration changes
        Me.ConfigurationIsBeingModifiedLock()
        ' Column "Status"
        If isLinked Then
            SetCellColors(
                    row.Cells(Constants.GLOBAL_COLUMN_INDEX_LINKAGESTATION_STATUS_IS_LINKED),
                    "",
                    Color.Black,
                    Color.LimeGreen
            )
        Else
            SetCellColors(
                    row.Cells(Constants.GLOBAL_COLUMN_INDEX_LINKAGESTATION_STATUS_IS_LINKED),
                    "",
                    Color.White,
                    Color.Red
            )
        End If
        ' Unlock configuration changes
        Me.ConfigurationIsBeingModifiedUnlock()
    End Sub

    ''' <summary>
    ''' Paints the enabled, running and reader-online cells with the same scheme as the linked cell:
    ''' black on lime green for True, white on red for False. Each cell gets empty text.
    ''' </summary>
    Private Sub ApplyStationStatus(
            row As DataGridViewRow,
            stationStatus As StationStatus
    )
        ' Lock configuration changes
        Me.ConfigurationIsBeingModifiedLock()
        ' Check
        If stationStatus Is Nothing Then
            ' A Nothing status is replaced by a freshly constructed StationStatus, so all three
            ' cells are still painted from its flags instead of keeping their old colors.
            stationStatus = New StationStatus()
        End If

        ' Column "Enabled"
        If stationStatus.IsEnabled Then
            SetCellColors(
                    row.Cells(Constants.GLOBAL_COLUMN_INDEX_LINKAGESTATION_ENABLED),
                    "",
                    Color.Black,
                    Color.LimeGreen
            )
        Else
            SetCellColors(
                    row.Cells(Constants.GLOBAL_COLUMN_INDEX_LINKAGESTATION_ENABLED),
                    "",
                    Color.White,
                    Color.Red
            )
        End If
        ' Column "Running"
        If stationStatus.IsRunning Then
            SetCellColors(
                    row.Cells(Constants.GLOBAL_COLUMN_INDEX_LINKAGESTATION_IS_RUNNING),
                    "",
                    Color.Black,
                    Color.LimeGreen
            )
        Else
            SetCellColors(
                    row.Cells(Constants.GLOBAL_COLUMN_INDEX_LINKAGESTATION_IS_RUNNING),
                    "",
                    Color.White,
                    Color.Red
            )
        End If
        ' Column "Reading"
        If stationStatus.ReaderIsOnLine Then
            SetCellColors(
                    row.Cells(Constants.GLOBAL_COLUMN_INDEX_LINKAGESTATION_READER_IS_ONLINE),
                    "",
                    Color.Black,
                    Color.LimeGreen
            )
        Else
            SetCellColors(
                    row.Cells(Constants.GLOBAL_COLUMN_INDEX_LINKAGESTATION_READER_IS_ONLINE),
                    "",
                    Color.White,
                    Color.Red
            )
        End If
        ' Unlock configuration changes
        Me.ConfigurationIsBeingModifiedUnlock()

    End Sub

    ''' <summary>
    ''' Passes Nothing as the text and Color.Empty as the background. A style color left Empty falls
    ''' back to the inherited grid style, so these cells lose both their text and the green/red
    ''' coloring.
    ''' </summary>
    Private Sub ClearRowStatusCells(
            row As DataGridViewRow
    )
        ' Lock configuration changes
        Me.ConfigurationIsBeingModifiedLock()
        ' Column "Enabled"
        SetCellColors(
                row.Cells(Constants.GLOBAL_COLUMN_INDEX_LINKAGESTATION_ENABLED),
                Nothing,
                Color.Black,
                Color.Empty
        )
        ' Column "Running"
        SetCellColors(
                row.Cells(Constants.GLOBAL_COLUMN_INDEX_LINKAGESTATION_IS_RUNNING),
                Nothing,
                Color.Black,
                Color.Empty
        )
        ' Column "Reading"
        SetCellColors(
                row.Cells(Constants.GLOBAL_COLUMN_INDEX_LINKAGESTATION_READER_IS_ONLINE),
                Nothing,
                Color.Black,
                Color.Empty
        )
        ' Unlock configuration changes
        Me.ConfigurationIsBeingModifiedUnlock()
    End Sub

    ' 
    ' Orders the rows as listed in the configuration
    Private Sub LoadRowsFromConfig()
        ' Lock configuration changes
        Me.ConfigurationIsBeingModifiedLock()
        ' StationViewOrder holds station names separated by ";". RemoveEmptyEntries drops blanks,
        ' so "B;;A;" yields ["B", "A"].
        Dim stationOrder As String = App.Configuration.StationViewOrder
        Dim separators(0) As Char
        separators(0) = ";"c
        Dim stationNames As List(Of String) = stationOrder.Split(separators, StringSplitOptions.RemoveEmptyEntries).ToList()
        ' insertIndex advances only when a named row is found, so unknown names take no slot.
        ' Example: grid [A, B, C] with order "C;X;A" moves C to 0, skips X and moves A to 1,
        ' giving [C, A, B]. Unlisted rows keep their relative order after the listed ones.
        Dim insertIndex As Integer = 0
        For index As Integer = 0 To stationNames.Count - 1
            Dim stationName As String = stationNames(index)
            ' The lookup goes through FindRowByName, so a name in the order list places its row
            ' only if its case matches the identifier exactly.
            Dim row As DataGridViewRow = FindRowByName(stationName)
            If row IsNot Nothing Then
                ' The row must leave the collection before it is inserted again, because a
                ' DataGridViewRow that already belongs to the grid cannot be inserted a second
                ' time.
                dgvStationStatus.Rows.Remove(row)
                dgvStationStatus.Rows.Insert(insertIndex, row)
                insertIndex += 1
            End If
        Next
        ' Repaints the grid once after all rows have been moved.
        dgvStationStatus.Refresh()
        ' Unlock configuration changes
        Me.ConfigurationIsBeingModifiedUnlock()
    End Sub

#End Region

#Region "DataGridView Linkage Stations Row Search"

    ' 
    ' Retrieves the index for a linkage station row
    Private Function FindRowIndex(
            ByVal name As String
    ) As Integer
        ' For each row
        For index As Integer = 0 To dgvStationStatus.Rows.Count - 1
            ' If row column "Identifier" matches searched value
            If dgvStationStatus.Rows(index).Cells(Constants.GLOBAL_COLUMN_INDEX_IDENTIFIER).Value.ToString().ToUpper() = name.ToUpper() Then
                ' return current index
                Return index
            End If
        Next
        ' Return error
        Return -1
    End Function

    ''' <summary>
    ''' Matches the identifier exactly, including case, unlike FindRowIndex, which ignores case.
    ''' Returns the first match or Nothing.
    ''' </summary>
    Private Function FindRowByName(
            ByVal name As String
    ) As DataGridViewRow
        ' For each row
        For Each row As DataGridViewRow In dgvStationStatus.Rows
            ' If row column "Identifier" matches searched value
            If row.Cells(Constants.GLOBAL_COLUMN_INDEX_IDENTIFIER).Value.ToString() = name Then
                ' return current row
                Return row
            End If
        Next row
        ' Return error
        Return Nothing
    End Function

    ''' <summary>
    ''' Compares the key with the config.ToString() text that FillRowFromStation stored in the
    ''' hidden cached-config cell, so a match needs the same string form. The comparison is exact
    ''' and case-sensitive, and the first matching row is returned, or Nothing if none matches.
    ''' </summary>
    Private Function FindRowByKey(
            ByVal key As String
    ) As DataGridViewRow
        ' For each row
        For Each row As DataGridViewRow In dgvStationStatus.Rows
            ' If row column matches searched value
            If row.Cells(Constants.GLOBAL_COLUMN_INDEX_LINKAGESTATION_CACHED_CONFIG).Value.ToString() = key Then
                ' return current row
                Return row
            End If
        Next row
        ' Return error
        Return Nothing
    End Function

#End Region

End Class
End Namespace
