' Stand-in for the SOLNONEXCore.mdl_Language message container: decodes nothing, answers a token
' (see HiddenToken.vb).
Namespace SOLNONEXCore
    Public Module mdl_Language
        Public Function TranslateMSG(id As Integer) As String
            Return Token("TM", id)
        End Function
    End Module
End Namespace
