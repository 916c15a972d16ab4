Namespace CabineTRACK_Host_UI
''' <summary>
''' The station list editor (Tools > Edit Stations). Not built yet: it changes nothing.
''' </summary>
Public Class frmEditStations
    Inherits Form

    Public ReadOnly Property IsChanged As Boolean
    Public ReadOnly Property IsUnitExport As Boolean
End Class
End Namespace
