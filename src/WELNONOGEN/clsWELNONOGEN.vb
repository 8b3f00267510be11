Namespace WELNONOGEN
    ''' <summary>
    ''' Reads and sets the screen's entity variables: one Collection a variable, its name under key
    ''' "Name" and its value under key "Value". Names match without regard to case.
    ''' </summary>
    Public Class clsWELNONOGEN

        ''' <summary>The variable's value, "" when the request has no such variable.</summary>
        Public Function FnRtnEntColValue(ByVal colEnt() As Collection, ByVal strName As String) As String
            Dim intIdx As Integer = FnFindEntCol(colEnt, strName)
            If intIdx < 0 Then Return ""
            Return CStr(colEnt(intIdx)("Value"))
        End Function

        ''' <summary>Sets the variable's value, adding the variable when the request has none.</summary>
        Public Sub FnChngEntColValues(ByRef colEnt() As Collection, ByVal strName As String, ByVal strValue As String)
            Dim intIdx As Integer = FnFindEntCol(colEnt, strName)
            If intIdx < 0 Then
                intIdx = If(colEnt Is Nothing, 0, colEnt.Length)
                ReDim Preserve colEnt(intIdx)
                colEnt(intIdx) = New Collection
                colEnt(intIdx).Add(strName, "Name")
            Else
                colEnt(intIdx).Remove("Value")
            End If
            colEnt(intIdx).Add(strValue, "Value")
        End Sub

        Private Function FnFindEntCol(ByVal colEnt() As Collection, ByVal strName As String) As Integer
            If colEnt Is Nothing Then Return -1
            For intIdx As Integer = 0 To colEnt.Length - 1
                If String.Equals(CStr(colEnt(intIdx)("Name")), strName, StringComparison.OrdinalIgnoreCase) Then Return intIdx
            Next
            Return -1
        End Function

    End Class
End Namespace
