''' <summary>
''' The pool of the program's hidden strings. Its strings are not read back here: ReadString gives
''' the string's number as text.
''' </summary>
Friend NotInheritable Class StringPool
    Public Shared Function ReadString(Id As Integer) As String
        Return Id.ToString()
    End Function
End Class
