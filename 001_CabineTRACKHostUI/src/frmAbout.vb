Namespace CabineTRACK_Host_UI
''' <summary>
''' The About box (Help > About). Not built yet: an empty dialog.
''' </summary>
Public Class frmAbout
    Inherits Form

    Public Shared Sub ShowAbout()
        Using About As New frmAbout()
            About.ShowDialog()
        End Using
    End Sub
End Class
End Namespace
