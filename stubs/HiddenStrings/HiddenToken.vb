' Stand-in: the program's own string containers hide their texts, and their decoders are not part
' of this repository. Nothing here decodes anything: every container answers a token made of its
' own short name and the id asked for, the same each time and distinct per id, such as ~T40_066~.
' Client and server stand-in read and write the same tokens, so messages built with them still
' round-trip.
Friend Module HiddenToken
    Friend Function Token(container As String, id As Integer) As String
        Return "~" & container & "_" & id.ToString("000") & "~"
    End Function
End Module
