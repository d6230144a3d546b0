' Stand-in for the obfuscator's string store: the program's own texts are hidden and not to be had,
' so each id stands for itself.
Namespace Holders
    Public NotInheritable Class ResourceStrings
        Public Shared Function GetString(ByVal id As Integer) As String
            Return "[" & id & "]"
        End Function
    End Class
End Namespace
