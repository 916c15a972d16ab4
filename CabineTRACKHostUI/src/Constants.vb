Namespace CabineTRACK_Host_UI
''' <summary>
''' The station grid's column indexes; the alarm column is 6.
''' </summary>
Friend NotInheritable Class Constants
    ''' <summary>
    ''' These must follow the grid's column order; adding or moving a grid column shifts every later
    ''' index here.
    ''' </summary>
    Public Const GLOBAL_COLUMN_INDEX_IDENTIFIER As Integer = 0
    Public Const GLOBAL_COLUMN_INDEX_ALIAS As Integer = 1
    Public Const GLOBAL_COLUMN_INDEX_DESCRIPTION As Integer = 2
    Public Const GLOBAL_COLUMN_INDEX_LINKAGESTATION_STATUS_IS_LINKED As Integer = 3
    Public Const GLOBAL_COLUMN_INDEX_LINKAGESTATION_ENABLED As Integer = 4
    Public Const GLOBAL_COLUMN_INDEX_LINKAGESTATION_IS_RUNNING As Integer = 5
    ''' <summary>
    ''' Index 6 is skipped, so a column inserted before this one moves both remaining constants up.
    ''' </summary>
    Public Const GLOBAL_COLUMN_INDEX_LINKAGESTATION_READER_IS_ONLINE As Integer = 7
    Public Const GLOBAL_COLUMN_INDEX_LINKAGESTATION_CACHED_CONFIG As Integer = 8
End Class
End Namespace
