' Stand-in for the product's hidden-string provider: each key gives a placeholder made of the
' key alone ("s" & n), never the hidden text.
Namespace Global.App.Support
    Public Module StringDecoder
        Public Function DecodeString(ByVal n As Integer) As String
            Return "s" & n
        End Function
    End Module
End Namespace
