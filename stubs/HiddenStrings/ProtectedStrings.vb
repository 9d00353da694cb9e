' Stand-in for the ProtectedStrings hidden-string container: decodes nothing, answers a token (see
' HiddenToken.vb).
Namespace ProtectedStrings
    Public NotInheritable Class Store
        Public Shared Function GetString(id As Integer) As String
            Return Token("PS", id)
        End Function
    End Class
End Namespace
