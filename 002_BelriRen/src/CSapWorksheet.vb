''' <summary>
''' Code names for the workbook's sheets.
''' </summary>
Friend NotInheritable Class CSapWorksheet

    Private Shared ReadOnly m_Random As New Random()

    Private Sub New()
    End Sub

    ''' <summary>
    ''' A new candidate such as "SAPSheet4711"; check it with IsUniqueCodeName.
    ''' </summary>
    Public Shared Function GenerateSheetCodeName() As String
        Return "SAPSheet" & m_Random.Next(1, 100000).ToString(Globalization.CultureInfo.InvariantCulture)
    End Function

    ''' <summary>
    ''' True when no sheet of the workbook has aName as its code name (compared without case, as VBA does).
    ''' </summary>
    Public Shared Function IsUniqueCodeName(ByVal aName As String) As Boolean
        For Each lSheet As Excel.Worksheet In Globals.ThisWorkbook.Worksheets
            If String.Compare(lSheet.GetCodeName(), aName, StringComparison.OrdinalIgnoreCase) = 0 Then
                Return False
            End If
        Next
        Return True
    End Function

End Class
