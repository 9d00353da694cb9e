' Stand-in for the NTSCORE.Python.STRFREE hidden-string container: decodes nothing, answers a token
' (see HiddenToken.vb).
Namespace NTSCORE
    Public NotInheritable Class Python
        Public Shared Function STRFREE(id As Integer) As String
            Return Token("SF", id)
        End Function
    End Class
End Namespace
