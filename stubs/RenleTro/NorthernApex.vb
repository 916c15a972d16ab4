' Stand-in for the maker's NorthernApex controls library: the controls the main form's designer
' builds, the tray manager and the theme manager, with only the members this project calls.
Imports System.Windows.Forms

Namespace NorthernApex

    Public Class ucXPButton
        Inherits Button
    End Class

    Public Class ucPropLink
        Inherits UserControl
    End Class

    Public Class ucHTMLStatusDisplay
        Inherits UserControl
    End Class

    ''' <summary>
    ''' While enabled, a minimized form is hidden and a tray icon shown instead; a double-click on the
    ''' icon brings the form back.
    ''' </summary>
    Public Class MinToSysTrayMgr
        Private ReadOnly mForm As Form
        Private ReadOnly mTrayIcon As New NotifyIcon()

        Public Property MinimizeToSysTray As Boolean

        Public Sub New(Owner As Form)
            mForm = Owner
            AddHandler Owner.Resize, AddressOf OnResize
            AddHandler Owner.FormClosed, Sub() mTrayIcon.Dispose()
            AddHandler mTrayIcon.DoubleClick, AddressOf Restore
        End Sub

        Public ReadOnly Property TrayIcon As NotifyIcon
            Get
                Return mTrayIcon
            End Get
        End Property

        Private Sub OnResize(sender As Object, e As EventArgs)
            If MinimizeToSysTray AndAlso mForm.WindowState = FormWindowState.Minimized Then
                mTrayIcon.Icon = mForm.Icon
                mTrayIcon.Text = mForm.Text
                mTrayIcon.Visible = True
                mForm.Hide()
            End If
        End Sub

        Public Sub Restore(sender As Object, e As EventArgs)
            mForm.Show()
            mForm.WindowState = FormWindowState.Normal
            mTrayIcon.Visible = False
            mForm.Activate()
        End Sub
    End Class

End Namespace

Namespace NorthernApex.UI.ThemeManager

    ''' <summary>
    ''' The stand-in has one theme, the system's own look, so there are no theme settings to load.
    ''' </summary>
    Public NotInheritable Class ThemeManager
        Public Shared Sub LoadSettings()
        End Sub
    End Class

End Namespace
