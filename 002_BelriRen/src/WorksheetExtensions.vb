Imports System.Runtime.CompilerServices

''' <summary>
''' Cell access by row and column and the sheet's code name, which keys matrix headers and layouts.
''' </summary>
Friend Module WorksheetExtensions

    <Extension()> _
    Public Function GetCodeName(ByVal aSheet As Excel.Worksheet) As String
        Return aSheet.CodeName
    End Function

    ''' <summary>
    ''' CodeName is read-only in Excel; _CodeName sets it.
    ''' </summary>
    <Extension()> _
    Public Sub SetCodeName(ByVal aSheet As Excel.Worksheet, ByVal aCodeName As String)
        aSheet._CodeName = aCodeName
    End Sub

    <Extension()> _
    Public Function GetCell(ByVal aSheet As Excel.Worksheet, ByVal aRow As Integer, ByVal aCol As Integer) As Excel.Range
        Return CType(aSheet.Cells(aRow, aCol), Excel.Range)
    End Function

    ''' <summary>
    ''' Relative A1 address, e.g. row 3, column 28 gives "AB3".
    ''' </summary>
    <Extension()> _
    Public Function GetCellAddress(ByVal aSheet As Excel.Worksheet, ByVal aRow As Integer, ByVal aCol As Integer) As String
        Return CStr(aSheet.GetCell(aRow, aCol).Address(False, False))
    End Function

    <Extension()> _
    Public Function GetCellFormula(ByVal aSheet As Excel.Worksheet, ByVal aRow As Integer, ByVal aCol As Integer) As String
        Return CStr(aSheet.GetCell(aRow, aCol).Formula)
    End Function

    ''' <summary>
    ''' The displayed value of the cell as text; an empty cell gives an empty string.
    ''' </summary>
    <Extension()> _
    Public Function GetCellValue(ByVal aSheet As Excel.Worksheet, ByVal aRow As Integer, ByVal aCol As Integer) As String
        Return CStr(If(aSheet.GetCell(aRow, aCol).Value2, String.Empty))
    End Function

    <Extension()> _
    Public Sub SetCellFormulaR1C1(ByVal aSheet As Excel.Worksheet, ByVal aRow As Integer, ByVal aCol As Integer, ByVal aFormula As String)
        aSheet.GetCell(aRow, aCol).FormulaR1C1 = aFormula
    End Sub

    ''' <summary>
    ''' The entire column aIndex (1-based).
    ''' </summary>
    <Extension()> _
    Public Function ColumnValues(ByVal aSheet As Excel.Worksheet, ByVal aIndex As Integer) As Excel.Range
        Return CType(aSheet.Columns(aIndex), Excel.Range)
    End Function

    ''' <summary>
    ''' The entire row aIndex (1-based).
    ''' </summary>
    <Extension()> _
    Public Function RowValues(ByVal aSheet As Excel.Worksheet, ByVal aIndex As Integer) As Excel.Range
        Return CType(aSheet.Rows(aIndex), Excel.Range)
    End Function

End Module
