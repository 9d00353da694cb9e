' Stand-in for the StringTable hidden-string container: decodes nothing, answers a token (see
' HiddenToken.vb).
Namespace StringProtection
    Public NotInheritable Class StringTable
        Public Shared Function GetString(id As Integer) As String
            Return Token("ST", id)
        End Function

        Public NotInheritable Class Decoder
            Public Shared Function Lookup(id As Integer) As String
                Return Token("ST", id)
            End Function
        End Class
    End Class
End Namespace
