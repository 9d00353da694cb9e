''' <summary>
''' Plain Splitter subclass that adds no members or behavior of its own.
''' </summary>
Public Class ZALLAVEXSplitter
    Inherits Splitter
End Class
