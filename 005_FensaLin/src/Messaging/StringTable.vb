' Stand-in for the product's hidden-string table (Messaging.StringTable): each key gives a
' placeholder made of the key alone ("s" & n), never the hidden text.
Namespace Global.Messaging
    Public Class StringTable
        Public Shared Function GetString(ByVal n As Integer) As String
            Return "s" & n
        End Function

        Public Shared Function Lookup(ByVal n As Integer) As String
            Return GetString(n)
        End Function
    End Class
End Namespace
