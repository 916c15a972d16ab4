Imports CabineTRACKHostLibrary

Namespace CabineTRACK_Host_UI
''' <summary>
''' The station list editor (Tools > Edit Stations): the stations in the database, added and edited
''' through frmEditStation and deleted; each change is saved at once through DBManager.
''' </summary>
Public Class frmEditStations
    Inherits Form

    Friend WithEvents lstStations As New ListBox() With {.Dock = DockStyle.Fill, .IntegralHeight = False}
    Friend WithEvents btnAdd As New Button() With {.Text = "&Add..."}
    Friend WithEvents btnEdit As New Button() With {.Text = "&Edit..."}
    Friend WithEvents btnDelete As New Button() With {.Text = "&Delete"}
    Friend ReadOnly btnClose As New Button() With {.Text = "Close", .DialogResult = DialogResult.Cancel}

    ''' <summary>True once a station was saved or deleted: the main window reloads its rows.</summary>
    Public ReadOnly Property IsChanged As Boolean

    ''' <summary>True once a station was saved or deleted: the host service must reload its station list.</summary>
    Public ReadOnly Property IsStationListReloadNeeded As Boolean

    Public Sub New()
        Text = "Edit Stations"
        ClientSize = New Size(380, 300)
        StartPosition = FormStartPosition.CenterParent
        CancelButton = btnClose
        Dim Buttons As New FlowLayoutPanel() With {.Dock = DockStyle.Right, .FlowDirection = FlowDirection.TopDown, .Width = 90}
        Buttons.Controls.AddRange({btnAdd, btnEdit, btnDelete, btnClose})
        Controls.Add(lstStations)
        Controls.Add(Buttons)
        LoadStations()
    End Sub

    Private Sub LoadStations()
        lstStations.DataSource = DBManager.GetInstance().GetStationList()
    End Sub

    Private Sub btnAdd_Click(sender As Object, e As EventArgs) Handles btnAdd.Click
        EditStation(Nothing)
    End Sub

    Private Sub btnEdit_Click(sender As Object, e As EventArgs) Handles btnEdit.Click, lstStations.DoubleClick
        If lstStations.SelectedItem IsNot Nothing Then EditStation(CType(lstStations.SelectedItem, StationConfig))
    End Sub

    Private Sub btnDelete_Click(sender As Object, e As EventArgs) Handles btnDelete.Click
        If lstStations.SelectedItem IsNot Nothing Then Saved(DBManager.GetInstance().DeleteStation(CType(lstStations.SelectedItem, StationConfig).Name))
    End Sub

    ''' <summary>Adds a station (Station Nothing) or edits one; OK saves it.</summary>
    Private Sub EditStation(Station As StationConfig)
        Dim Stations = CType(lstStations.DataSource, List(Of StationConfig))
        Using Editor As New frmEditStation(Station, Stations)
            If Editor.ShowDialog(Me) = DialogResult.OK Then
                Saved(If(Station Is Nothing, DBManager.GetInstance().AddStation(Editor.StnConfig, Stations.Count), DBManager.GetInstance().UpdateStation(Editor.StnConfig)))
            End If
        End Using
    End Sub

    Private Sub Saved(Done As Boolean)
        If Not Done Then MessageBox.Show("The station list could not be saved to the database.", My.Resources.Caption_Error, MessageBoxButtons.OK, MessageBoxIcon.Error)
        _IsChanged = _IsChanged OrElse Done
        _IsStationListReloadNeeded = _IsChanged
        LoadStations()
    End Sub
End Class
End Namespace
