Imports System.Reflection
Imports LanmeTor

' What the scanner tests share: the program's grids, node rows and calls of frm_main's methods.
Module ScannerRows
    ReadOnly Property data As frm_Data
        Get
            Return LanmeTor.My.MyProject.Forms.frm_Data
        End Get
    End Property

    ' A node row of 63 cells: column 0 the name, the given (column, value) pairs set, the others "".
    Function node(ByVal name As String, ParamArray cells() As Object) As Object()
        Dim row(62) As Object
        For c As Integer = 0 To 62
            row(c) = ""
        Next
        row(0) = name
        For i As Integer = 0 To cells.Length - 1 Step 2
            row(CInt(cells(i))) = cells(i + 1)
        Next
        Return row
    End Function

    ' Calls one of frm_main's methods (most are Private, as the scan loop calls them).
    Function run(ByVal form As frm_main, ByVal method As String, ParamArray args() As Object) As Object
        Return GetType(frm_main).GetMethod(method, BindingFlags.Instance Or BindingFlags.NonPublic Or BindingFlags.Public).Invoke(form, args)
    End Function
End Module
