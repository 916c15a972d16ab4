Namespace CabineTRACK_Host_UI
''' <summary>
''' The settings editor (Tools > Options). Not built yet: an empty dialog.
''' </summary>
Public Class frmOptions
    Inherits Form
End Class
End Namespace
