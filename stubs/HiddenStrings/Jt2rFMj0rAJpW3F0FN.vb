' Stand-in for the fg2PJi9rg2PZJTRibT hidden-string container: decodes nothing, answers a token
' (see HiddenToken.vb).
Namespace fg2PJi9rg2PZJTRibT
    Public NotInheritable Class Jt2rFMj0rAJpW3F0FN
        Public Shared Function eSFm2vGuYq(id As Integer) As String
            Return Token("ES", id)
        End Function
    End Class
End Namespace
