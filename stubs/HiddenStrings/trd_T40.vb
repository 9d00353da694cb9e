' Stand-in for the trd_T40 hidden-string container: decodes nothing, each prm_NNN answers a token
' (see HiddenToken.vb).
Public NotInheritable Class trd_T40
    Public Shared ReadOnly Property prm_002 As String
        Get
            Return Token("T40", 2)
        End Get
    End Property
    Public Shared ReadOnly Property prm_037 As String
        Get
            Return Token("T40", 37)
        End Get
    End Property
    Public Shared ReadOnly Property prm_038 As String
        Get
            Return Token("T40", 38)
        End Get
    End Property
    Public Shared ReadOnly Property prm_044 As String
        Get
            Return Token("T40", 44)
        End Get
    End Property
    Public Shared ReadOnly Property prm_058 As String
        Get
            Return Token("T40", 58)
        End Get
    End Property
    Public Shared ReadOnly Property prm_066 As String
        Get
            Return Token("T40", 66)
        End Get
    End Property
    Public Shared ReadOnly Property prm_068 As String
        Get
            Return Token("T40", 68)
        End Get
    End Property
    Public Shared ReadOnly Property prm_069 As String
        Get
            Return Token("T40", 69)
        End Get
    End Property
    Public Shared ReadOnly Property prm_072 As String
        Get
            Return Token("T40", 72)
        End Get
    End Property
    Public Shared ReadOnly Property prm_073 As String
        Get
            Return Token("T40", 73)
        End Get
    End Property
    Public Shared ReadOnly Property prm_096 As String
        Get
            Return Token("T40", 96)
        End Get
    End Property
    Public Shared ReadOnly Property prm_097 As String
        Get
            Return Token("T40", 97)
        End Get
    End Property
    Public Shared ReadOnly Property prm_098 As String
        Get
            Return Token("T40", 98)
        End Get
    End Property
    Public Shared ReadOnly Property prm_099 As String
        Get
            Return Token("T40", 99)
        End Get
    End Property
    Public Shared ReadOnly Property prm_100 As String
        Get
            Return Token("T40", 100)
        End Get
    End Property
    Public Shared ReadOnly Property prm_101 As String
        Get
            Return Token("T40", 101)
        End Get
    End Property
    Public Shared ReadOnly Property prm_104 As String
        Get
            Return Token("T40", 104)
        End Get
    End Property
    Public Shared ReadOnly Property prm_109 As String
        Get
            Return Token("T40", 109)
        End Get
    End Property
    Public Shared ReadOnly Property prm_155 As String
        Get
            Return Token("T40", 155)
        End Get
    End Property
    Public Shared ReadOnly Property prm_156 As String
        Get
            Return Token("T40", 156)
        End Get
    End Property
    Public Shared ReadOnly Property prm_161 As String
        Get
            Return Token("T40", 161)
        End Get
    End Property
    Public Shared ReadOnly Property prm_170 As String
        Get
            Return Token("T40", 170)
        End Get
    End Property
    Public Shared ReadOnly Property prm_171 As String
        Get
            Return Token("T40", 171)
        End Get
    End Property
    Public Shared ReadOnly Property prm_172 As String
        Get
            Return Token("T40", 172)
        End Get
    End Property
    Public Shared ReadOnly Property prm_191 As String
        Get
            Return Token("T40", 191)
        End Get
    End Property
End Class
