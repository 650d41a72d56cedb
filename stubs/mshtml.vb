' Stand-in for the IE DOM's COM interop type mshtml.HTMLImg, which is not to be had here. It holds
' only the members HTMLEmbedImages and HTMLResizeImages use, so that they compile; nothing
' implements it.
Namespace Global.mshtml
    Public Interface HTMLImg
        Property src As String
        Property alt As String
        Property width As Integer
        Property height As Integer
        ReadOnly Property outerHTML As String
    End Interface
End Namespace
