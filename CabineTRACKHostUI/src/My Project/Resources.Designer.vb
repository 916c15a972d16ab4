Namespace My.Resources

    ''' <summary>The Resources resources (Resources.resx).</summary>
    <Global.Microsoft.VisualBasic.HideModuleName()>
    Friend Module Resources
        Private resourceMan As Global.System.Resources.ResourceManager

        Friend ReadOnly Property ResourceManager As Global.System.Resources.ResourceManager
            Get
                If resourceMan Is Nothing Then
                    resourceMan = New Global.System.Resources.ResourceManager("Resources", GetType(Resources).Assembly)
                End If
                Return resourceMan
            End Get
        End Property

        Friend ReadOnly Property MODULE_NAME_UI_CoreConfigurationFileName As String
            Get
                Return ResourceManager.GetString("MODULE_NAME_UI_CoreConfigurationFileName")
            End Get
        End Property

        Friend ReadOnly Property MODULE_NAME_UI_ThrowExceptions As String
            Get
                Return ResourceManager.GetString("MODULE_NAME_UI_ThrowExceptions")
            End Get
        End Property

        Friend ReadOnly Property MODULE_NAME_UI_RegistryThrowExceptions As String
            Get
                Return ResourceManager.GetString("MODULE_NAME_UI_RegistryThrowExceptions")
            End Get
        End Property

        Friend ReadOnly Property CoreService As String
            Get
                Return ResourceManager.GetString("CoreService")
            End Get
        End Property

        Friend ReadOnly Property MonitorService As String
            Get
                Return ResourceManager.GetString("MonitorService")
            End Get
        End Property

        Friend ReadOnly Property AddNewStation As String
            Get
                Return ResourceManager.GetString("AddNewStation")
            End Get
        End Property

        Friend ReadOnly Property EditStation As String
            Get
                Return ResourceManager.GetString("EditStation")
            End Get
        End Property

        Friend ReadOnly Property Caption_Error As String
            Get
                Return ResourceManager.GetString("Caption_Error")
            End Get
        End Property

        Friend ReadOnly Property check_icon_green As Global.System.Drawing.Bitmap
            Get
                Return CType(ResourceManager.GetObject("check_icon_green"), Global.System.Drawing.Bitmap)
            End Get
        End Property

        Friend ReadOnly Property x_icon_red As Global.System.Drawing.Bitmap
            Get
                Return CType(ResourceManager.GetObject("x_icon_red"), Global.System.Drawing.Bitmap)
            End Get
        End Property
    End Module
End Namespace
