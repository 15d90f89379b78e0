''' <summary>
''' Two workbook objects are equal when they stand for the same document, i.e. have the same full name.
''' </summary>
Friend Class CWorkbookEqualityComparer
    Implements IEqualityComparer(Of Excel.Workbook)

    Public Overloads Function Equals(ByVal aWorkbook1 As Excel.Workbook, ByVal aWorkbook2 As Excel.Workbook) As Boolean Implements IEqualityComparer(Of Excel.Workbook).Equals
        If aWorkbook1 Is Nothing OrElse aWorkbook2 Is Nothing Then
            Return aWorkbook1 Is aWorkbook2
        End If
        Return aWorkbook1 Is aWorkbook2 OrElse String.Compare(aWorkbook1.FullName, aWorkbook2.FullName, StringComparison.OrdinalIgnoreCase) = 0
    End Function

    Public Overloads Function GetHashCode(ByVal aWorkbook As Excel.Workbook) As Integer Implements IEqualityComparer(Of Excel.Workbook).GetHashCode
        If aWorkbook Is Nothing Then Return 0
        Return StringComparer.OrdinalIgnoreCase.GetHashCode(If(aWorkbook.FullName, String.Empty))
    End Function

End Class
