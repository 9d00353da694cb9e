' Stand-in for the NTSCStr hidden-string container: decodes nothing, answers a token (see
' HiddenToken.vb).
Public Module NTSCStrings
    Public Function NTSCStr(id As Integer) As String
        Return Token("NC", id)
    End Function
End Module
