' Stand-in for the enumerations of the Excel object model (Microsoft.Office.Interop.Excel), with Excel's values.
Namespace Microsoft.Office.Interop.Excel
    ''' <summary>
    ''' Each enum declares only some of Excel's members. For example, XlDVType has just
    ''' xlValidateList and XlChartType covers a subset of chart types. The values that are declared
    ''' match Excel's.
    ''' </summary>
    Public Enum XlMousePointer
        xlDefault = -4143
        xlWait = 2
    End Enum
    Public Enum XlCalculation
        xlCalculationAutomatic = -4105
        xlCalculationManual = -4135
        xlCalculationSemiautomatic = 2
    End Enum
    Public Enum XlReferenceStyle
        xlA1 = 1
        xlR1C1 = -4150
    End Enum
    Public Enum XlCellType
        xlCellTypeFormulas = -4123
        xlCellTypeConstants = 2
    End Enum
    <Flags> Public Enum XlSpecialCellsValue
        xlNumbers = 1
        xlTextValues = 2
        xlLogical = 4
        xlErrors = 16
    End Enum
    Public Enum XlSheetVisibility
        xlSheetVisible = -1
        xlSheetHidden = 0
        xlSheetVeryHidden = 2
    End Enum
    Public Enum XlSummaryRow
        xlSummaryAbove = 0
        xlSummaryBelow = 1
    End Enum
    Public Enum XlSummaryColumn
        xlSummaryOnLeft = -4131
        xlSummaryOnRight = -4152
    End Enum
    Public Enum XlVAlign
        xlVAlignTop = -4160
        xlVAlignCenter = -4108
        xlVAlignBottom = -4107
    End Enum
    Public Enum XlHAlign
        xlHAlignLeft = -4131
        xlHAlignGeneral = 1
    End Enum
    Public Enum XlDVType
        xlValidateList = 3
    End Enum
    Public Enum XlAutoFillType
        xlFillDefault = 0
    End Enum
    Public Enum XlFileFormat
        xlOpenXMLWorkbook = 51
        xlOpenXMLWorkbookMacroEnabled = 52
    End Enum
    Public Enum XlFindLookIn
        xlFormulas = -4123
        xlValues = -4163
    End Enum
    Public Enum XlLookAt
        xlWhole = 1
        xlPart = 2
    End Enum
    Public Enum XlSearchDirection
        xlNext = 1
        xlPrevious = 2
    End Enum
    Public Enum XlPivotTableSourceType
        xlDatabase = 1
        xlExternal = 2
    End Enum
    Public Enum XlPivotFieldOrientation
        xlHidden = 0
        xlRowField = 1
        xlColumnField = 2
        xlPageField = 3
        xlDataField = 4
    End Enum
    Public Enum XlChartLocation
        xlLocationAsNewSheet = 1
        xlLocationAsObject = 2
    End Enum
    Public Enum XlChartType
        xlColumnClustered = 51
        xl3DColumnClustered = 54
        xlBarClustered = 57
        xl3DBarClustered = 60
        xlLineMarkers = 65
        xl3DLine = -4101
        xlPie = 5
        xl3DPie = -4102
        xlXYScatter = -4169
        xlAreaStacked = 76
        xl3DAreaStacked = 78
        xlDoughnut = -4120
        xlRadarMarkers = 81
        xlSurface = 83
        xlBubble = 15
        xlBubble3DEffect = 87
    End Enum
End Namespace
