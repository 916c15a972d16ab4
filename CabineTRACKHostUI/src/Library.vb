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
