' Stand-in for the product's hidden-string provider that soltazo_shelly imports: each key gives a
' placeholder made of the key alone ("s" & n), never the hidden text.
Namespace A
    Public Module cf84543f90617a42ff99ff7679759b5f7
        Public Function getstring(ByVal n As Integer) As String
            Return "s" & n
        End Function
    End Module
End Namespace
