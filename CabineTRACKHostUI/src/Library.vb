Namespace App.Holders
    ''' <summary>
    ''' The names of the stored settings (My.Settings) that the first run imports.
    ''' </summary>
    Friend NotInheritable Class CloudWatchBase
        Public Const Setting As String = "CoreEndpointName"
        Public Const DatabaseSetting As String = "DBConnString"
        Public Const BrokerSetting As String = "CoreMonitorEndpointName"
        Public Const BrokerUsernameSetting As String = "BrokerUsername"
        Public Const BrokerPasswordSetting As String = "BrokerPassword"
    End Class
End Namespace

Namespace Library.Interfaces
    ''' <summary>
    ''' Reads the stored settings (My.Settings) by name.
    ''' </summary>
    Friend NotInheritable Class FileService
        Public Shared ReadOnly Property Instance As New FileService()

        Public Function GetString(Name As String) As String
            Return CStr(My.Settings(Name))
        End Function
    End Class
End Namespace

Namespace Library.Security
    ''' <summary>
    ''' The stored settings' encryption, with the key from the resources: the Westwind configuration
    ''' package's own, which encrypts the settings file too. The package keeps that class internal,
    ''' so it is reached by reflection.
    ''' </summary>
    Friend NotInheritable Class Encryption
        Public Shared Function DecryptString(Value As String) As String
            Dim Crypto As Type = GetType(Westwind.Utilities.Configuration.AppConfiguration).Assembly.GetType("Westwind.Utilities.Encryption")
            Return CStr(Crypto.GetMethod("DecryptString", {GetType(String), GetType(String)}).Invoke(Nothing, {Value, My.Resources.MODULE_NAME_UI_RegistryThrowExceptions}))
        End Function
    End Class
End Namespace
