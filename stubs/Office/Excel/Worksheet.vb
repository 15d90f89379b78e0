' Stand-in for Excel's Worksheet (Microsoft.Office.Interop.Excel): an in-memory sheet of cells with rows, columns,
' outline, protection, selection and the sheet-level members that 002_BelriRen calls.
Imports System.Runtime.InteropServices

Namespace Microsoft.Office.Interop.Excel
    ''' <summary>The members that the code reaches through CType(ws, Excel._Worksheet).</summary>
    Public Interface _Worksheet
        Sub Activate()
        Sub Unprotect(Optional Password As Object = Nothing)
        ReadOnly Property Range(Cell1 As Object, Optional Cell2 As Object = Nothing) As Range
        Function PivotTables(Optional Index As Object = Nothing) As Object
    End Interface

    ''' <summary>Height, width, visibility and outline level of one row or column.</summary>
    Friend Class CLineInfo
        Public Size As Object
        Public Hidden As Boolean
        Public Level As Integer = 1
    End Class

    Public Class Worksheet
        Implements _Worksheet

        Friend m_Book As Workbook
        Friend ReadOnly m_Cells As New Dictionary(Of Long, CCell)
        Friend ReadOnly m_RowInfo As New Dictionary(Of Integer, CLineInfo)
        Friend ReadOnly m_ColInfo As New Dictionary(Of Integer, CLineInfo)
        Friend ReadOnly m_PivotTables As New List(Of PivotTable)
        Friend m_Selection As Range
        Friend m_ActiveCell As Range
        Friend m_Password As String
        Friend m_Deleted As Boolean
        Private m_Name As String
        Private m_CodeName As String
        Private m_Outline As Outline

        Friend Sub New(aBook As Workbook, aName As String, aCodeName As String)
            m_Book = aBook : m_Name = aName : m_CodeName = aCodeName
            m_ActiveCell = New Range(Me, New CellRect(1, 1, 1, 1))
            m_Selection = m_ActiveCell
        End Sub

        Public ReadOnly Property Application As Application
            Get
                Return m_Book.Application
            End Get
        End Property

        Public ReadOnly Property Parent As Object
            Get
                Return m_Book
            End Get
        End Property

        Public Property Name As String
            Get
                Return m_Name
            End Get
            Set(value As String)
                If String.IsNullOrEmpty(value) OrElse value.Length > 31 OrElse value.IndexOfAny(":\/?*[]".ToCharArray()) >= 0 Then Throw XlError("That name is not valid for a sheet.")
                If m_Book.FindSheet(value) IsNot Nothing AndAlso m_Book.FindSheet(value) IsNot Me Then Throw XlError("That name is already taken.")
                m_Name = value
            End Set
        End Property

        ''' <summary>The sheet's code name: unique in the workbook, kept with the file.</summary>
        Public Property CodeName As String
            Get
                Return m_CodeName
            End Get
            Set(value As String)
                ' Excel's object model exposes CodeName as read-only, but this stub lets it be
                ' set. It throws only when another sheet of the same workbook already has that
                ' code name, compared without regard to case.
                For Each s As Worksheet In m_Book.Worksheets
                    If s IsNot Me AndAlso String.Equals(s.m_CodeName, value, StringComparison.OrdinalIgnoreCase) Then Throw XlError("Ambiguous code name " & value)
                Next
                m_CodeName = value
            End Set
        End Property

        Public Property _CodeName As String
            Get
                Return CodeName
            End Get
            Set(value As String)
                CodeName = value
            End Set
        End Property

        Public ReadOnly Property Index As Integer
            Get
                Return m_Book.m_Sheets.IndexOf(Me) + 1
            End Get
        End Property

        Public Property Visible As XlSheetVisibility = XlSheetVisibility.xlSheetVisible

        Public ReadOnly Property Cells(Optional RowIndex As Object = Nothing, Optional ColumnIndex As Object = Nothing) As Range
            Get
                Dim r As New Range(Me, New CellRect(1, 1, MaxRows, MaxCols))
                Return If(IsOmitted(RowIndex) AndAlso IsOmitted(ColumnIndex), r, r.Cells(RowIndex, ColumnIndex))
            End Get
        End Property

        Public ReadOnly Property Rows(Optional RowIndex As Object = Nothing) As Range
            Get
                Return Cells.Rows(RowIndex)
            End Get
        End Property

        Public ReadOnly Property Columns(Optional ColumnIndex As Object = Nothing) As Range
            Get
                Return Cells.Columns(ColumnIndex)
            End Get
        End Property

        Public ReadOnly Property Range(Cell1 As Object, Optional Cell2 As Object = Nothing) As Range Implements _Worksheet.Range
            Get
                Dim r1 As Range = If(TypeOf Cell1 Is Range, DirectCast(Cell1, Range), m_Book.Application.ParseRange(Me, CStr(Cell1)))
                If IsOmitted(Cell2) Then Return r1
                Dim r2 As Range = If(TypeOf Cell2 Is Range, DirectCast(Cell2, Range), m_Book.Application.ParseRange(Me, CStr(Cell2)))
                Dim a As CellRect = r1.Bounds, b As CellRect = r2.Bounds
                Return New Range(r1.m_Sheet, New CellRect(Math.Min(a.R1, b.R1), Math.Min(a.C1, b.C1), Math.Max(a.R2, b.R2), Math.Max(a.C2, b.C2)))
            End Get
        End Property

        ''' <summary>From A1 to the last row and column that hold anything.</summary>
        Public ReadOnly Property UsedRange As Range
            Get
                Dim r1 As Integer = Integer.MaxValue, c1 As Integer = Integer.MaxValue, r2 As Integer = 0, c2 As Integer = 0
                For Each k As Long In m_Cells.Keys
                    Dim r As Integer = CInt(k \ MaxCols) + 1, c As Integer = CInt(k Mod MaxCols) + 1
                    r1 = Math.Min(r1, r) : c1 = Math.Min(c1, c) : r2 = Math.Max(r2, r) : c2 = Math.Max(c2, c)
                Next
                If r2 = 0 Then Return New Range(Me, New CellRect(1, 1, 1, 1))
                Return New Range(Me, New CellRect(r1, c1, r2, c2))
            End Get
        End Property

        Public ReadOnly Property Outline As Outline
            Get
                If m_Outline Is Nothing Then m_Outline = New Outline(Me)
                Return m_Outline
            End Get
        End Property

        Public ReadOnly Property ProtectContents As Boolean
            Get
                Return m_Password IsNot Nothing
            End Get
        End Property

        Public Sub Protect(Optional Password As Object = Nothing, Optional DrawingObjects As Object = Nothing, Optional Contents As Object = Nothing, Optional Scenarios As Object = Nothing, Optional UserInterfaceOnly As Object = Nothing)
            ' Only the password is kept, and DrawingObjects, Contents, Scenarios and
            ' UserInterfaceOnly are ignored. So, unlike Excel, a sheet protected with
            ' UserInterfaceOnly:=True still refuses changes made from code, and Contents:=False
            ' still locks cells. A second call on a sheet that is already protected keeps the
            ' first password.
            If m_Password Is Nothing Then m_Password = If(IsOmitted(Password), "", CStr(Password))
        End Sub

        Public Sub Unprotect(Optional Password As Object = Nothing) Implements _Worksheet.Unprotect
            If m_Password Is Nothing Then Return
            If m_Password <> If(IsOmitted(Password), "", CStr(Password)) Then Throw XlError("The password you supplied is not correct.")
            m_Password = Nothing
        End Sub

        Public Sub Activate() Implements _Worksheet.Activate
            m_Book.ActivateSheet(Me)
        End Sub

        Public Sub [Select](Optional Replace As Object = Nothing)
            ' Replace is ignored and the sheet is only activated, whereas in Excel Replace:=False
            ' adds the sheet to the current group of selected sheets.
            m_Book.ActivateSheet(Me)
        End Sub

        Public Sub Calculate()
            m_Book.Recalculate(Me)
        End Sub

        ''' <summary>Copies the sheet before or after a sheet (of any workbook), or into a new workbook.</summary>
        Public Sub Copy(Optional Before As Object = Nothing, Optional After As Object = Nothing)
            Dim lTarget As Workbook, lPos As Integer
            If Not IsOmitted(Before) Then
                lTarget = DirectCast(Before, Worksheet).m_Book : lPos = DirectCast(Before, Worksheet).Index - 1
            ElseIf Not IsOmitted(After) Then
                lTarget = DirectCast(After, Worksheet).m_Book : lPos = DirectCast(After, Worksheet).Index
            Else
                lTarget = Application.Workbooks.AddEmpty() : lPos = 0
            End If
            Dim lName As String = m_Name, n As Integer = 2
            While lTarget.FindSheet(lName) IsNot Nothing
                lName = m_Name & " (" & n & ")" : n += 1
            End While
            Dim lCopy As New Worksheet(lTarget, lName, lTarget.NewCodeName()) With {.Visible = Visible, .m_Password = m_Password}
            ' Only cell contents, cell formats and row and column info are carried over. Excel
            ' copies a sheet's pivot tables with it, but here neither the pivot tables nor the
            ' outline settings of the source sheet reach the copy.
            For Each kv In m_Cells
                lCopy.m_Cells(kv.Key) = New CCell() With {.Formula = kv.Value.Formula, .Value = kv.Value.Value, .IsError = kv.Value.IsError, .NumberFormat = kv.Value.NumberFormat, .Style = kv.Value.Style, .Locked = kv.Value.Locked, .Color = kv.Value.Color, .ColorIndex = kv.Value.ColorIndex, .HAlign = kv.Value.HAlign, .VAlign = kv.Value.VAlign, .Validation = kv.Value.Validation, .Comment = kv.Value.Comment}
            Next
            For Each kv In m_RowInfo
                lCopy.m_RowInfo(kv.Key) = New CLineInfo() With {.Size = kv.Value.Size, .Hidden = kv.Value.Hidden, .Level = kv.Value.Level}
            Next
            For Each kv In m_ColInfo
                lCopy.m_ColInfo(kv.Key) = New CLineInfo() With {.Size = kv.Value.Size, .Hidden = kv.Value.Hidden, .Level = kv.Value.Level}
            Next
            lTarget.InsertSheet(lCopy, lPos)
            lTarget.Recalculate(lCopy)
        End Sub

        Public Sub Delete()
            m_Book.RemoveSheet(Me)
        End Sub

        ''' <summary>Prints the used range as tab-separated text to Application.PrintedPages.</summary>
        Public Function PrintOut(Optional From As Object = Nothing, Optional [To] As Object = Nothing, Optional Copies As Object = Nothing, Optional Preview As Object = Nothing, Optional ActivePrinter As Object = Nothing, Optional PrintToFile As Object = Nothing, Optional Collate As Object = Nothing, Optional PrToFileName As Object = Nothing, Optional IgnorePrintAreas As Object = Nothing) As Object
            ' All arguments are ignored and nothing reaches a printer. Hidden rows are skipped but
            ' hidden columns are still written, whereas Excel leaves hidden columns out of a
            ' printout too.
            Dim u As CellRect = UsedRange.Bounds
            Dim lText As New Text.StringBuilder(m_Name & vbLf)
            For r As Integer = u.R1 To u.R2
                If m_RowInfo.ContainsKey(r) AndAlso m_RowInfo(r).Hidden Then Continue For
                Dim lRow As Integer = r
                lText.AppendLine(String.Join(vbTab, Enumerable.Range(u.C1, u.Cols).Select(Function(c) Convert.ToString(GetCell(lRow, c, False)?.Value, Globalization.CultureInfo.CurrentCulture))))
            Next
            Application.PrintedPages.Add(lText.ToString())
            Return True
        End Function

        Public Function PivotTables(Optional Index As Object = Nothing) As Object Implements _Worksheet.PivotTables
            Dim lAll As New PivotTables(Me)
            Return If(IsOmitted(Index), lAll, lAll.Item(Index))
        End Function

        Friend Shared Function Key(aRow As Integer, aCol As Integer) As Long
            Return CLng(aRow - 1) * MaxCols + (aCol - 1)
        End Function

        Friend Function GetCell(aRow As Integer, aCol As Integer, aCreate As Boolean) As CCell
            Dim c As CCell = Nothing
            If Not m_Cells.TryGetValue(Key(aRow, aCol), c) AndAlso aCreate Then
                c = New CCell()
                m_Cells(Key(aRow, aCol)) = c
            End If
            Return c
        End Function

        Friend Function Line(aRows As Boolean, aIndex As Integer) As CLineInfo
            Dim d As Dictionary(Of Integer, CLineInfo) = If(aRows, m_RowInfo, m_ColInfo)
            Dim li As CLineInfo = Nothing
            If Not d.TryGetValue(aIndex, li) Then
                li = New CLineInfo()
                d(aIndex) = li
            End If
            Return li
        End Function

        ''' <summary>A locked cell of a protected sheet cannot be changed.</summary>
        Friend Sub CheckWritable(aRow As Integer, aCol As Integer)
            If m_Password IsNot Nothing AndAlso If(GetCell(aRow, aCol, False)?.Locked, True) Then Throw XlError("The cell or chart that you are trying to change is on a protected sheet.")
        End Sub

        ''' <summary>Writes what the user or the code puts into a cell: a formula, "'" text, a constant or nothing.</summary>
        Friend Sub SetInput(aRow As Integer, aCol As Integer, aValue As Object)
            If TypeOf aValue Is Range Then aValue = DirectCast(aValue, Range).Value
            CheckWritable(aRow, aCol)
            Dim c As CCell = GetCell(aRow, aCol, True)
            Dim lAsText As Boolean = String.Equals(TryCast(c.NumberFormat, String), "@")
            c.Formula = Nothing : c.Value = Nothing : c.IsError = False : c.Refs = Nothing
            Dim s As String = TryCast(aValue, String)
            If IsOmitted(aValue) OrElse s = "" AndAlso s IsNot Nothing Then
            ElseIf s IsNot Nothing AndAlso s.StartsWith("=") AndAlso s.Length > 1 AndAlso Not lAsText Then
                c.Formula = s
                m_Book.Evaluate(Me, aRow, aCol, c)
            ElseIf s IsNot Nothing AndAlso s.StartsWith("'") Then
                c.Value = s.Substring(1)
            Else
                c.Value = ConvertInput(aValue, lAsText)
            End If
            If c.IsEmpty AndAlso c.Style = "Normal" AndAlso String.Equals(TryCast(c.NumberFormat, String), "General") AndAlso c.Color Is Nothing AndAlso c.Validation Is Nothing Then m_Cells.Remove(Key(aRow, aCol))
            m_Book.CellChanged(Me, aRow, aCol)
        End Sub
    End Class

    Public Class Outline
        Private ReadOnly m_Sheet As Worksheet
        Friend Sub New(aSheet As Worksheet)
            m_Sheet = aSheet
        End Sub
        Public Property SummaryRow As XlSummaryRow = XlSummaryRow.xlSummaryBelow
        Public Property SummaryColumn As XlSummaryColumn = XlSummaryColumn.xlSummaryOnRight
        Public Property AutomaticStyles As Boolean

        ''' <summary>Shows the rows (columns) up to the given outline level and hides the deeper ones.</summary>
        Public Function ShowLevels(Optional RowLevels As Object = Nothing, Optional ColumnLevels As Object = Nothing) As Object
            If Not IsOmitted(RowLevels) AndAlso CInt(RowLevels) > 0 Then
                For Each li As CLineInfo In m_Sheet.m_RowInfo.Values
                    li.Hidden = li.Level > CInt(RowLevels)
                Next
            End If
            If Not IsOmitted(ColumnLevels) AndAlso CInt(ColumnLevels) > 0 Then
                For Each li As CLineInfo In m_Sheet.m_ColInfo.Values
                    li.Hidden = li.Level > CInt(ColumnLevels)
                Next
            End If
            Return True
        End Function
    End Class

    Public Class Style
        Private ReadOnly m_Styles As Styles
        Friend Sub New(aStyles As Styles, aName As String)
            m_Styles = aStyles : Name = aName
        End Sub
        Public ReadOnly Property Name As String
        Public Property Locked As Boolean = True
        Friend m_Color As Object
        Friend m_Bold As Boolean

        Public ReadOnly Property Interior As Interior
            Get
                Return New Interior(Nothing, Me)
            End Get
        End Property

        Public ReadOnly Property Font As Font
            Get
                Return New Font(Me)
            End Get
        End Property

        ''' <summary>Removes the style; its cells go back to Normal.</summary>
        Public Sub Delete()
            If Name = "Normal" Then Throw XlError("Delete method of Style class failed")
            m_Styles.Remove(Me)
        End Sub
    End Class

    Public Class Font
        Private ReadOnly m_Style As Style
        Friend Sub New(aStyle As Style)
            m_Style = aStyle
        End Sub
        Public Property Bold As Object
            Get
                Return m_Style.m_Bold
            End Get
            Set(value As Object)
                m_Style.m_Bold = CBool(value)
            End Set
        End Property
    End Class

    Public Class Comment
        Private ReadOnly m_Range As Range
        Friend Sub New(aRange As Range)
            m_Range = aRange
        End Sub
        Public Sub Delete()
            Dim c As CCell = m_Range.FirstCell(False)
            If c IsNot Nothing Then c.Comment = Nothing
        End Sub
    End Class

    Public Class Validation
        Private ReadOnly m_Range As Range
        Friend Sub New(aRange As Range)
            m_Range = aRange
        End Sub
        Public Sub Add(Type As XlDVType, Optional AlertStyle As Object = Nothing, Optional [Operator] As Object = Nothing, Optional Formula1 As Object = Nothing, Optional Formula2 As Object = Nothing)
            ' Excel raises an error when Add is called on a range that already has validation, and
            ' it applies AlertStyle, Operator and Formula2. This stub overwrites any existing
            ' validation on the cells and keeps only Type and Formula1.
            m_Range.ForEachCell(Sub(c) c.Validation = CInt(Type) & "," & CStr(Formula1), True)
        End Sub
        Public Sub Delete()
            m_Range.ForEachCell(Sub(c) c.Validation = Nothing, False)
        End Sub
        ''' <summary>The XlDVType of the first cell's validation; like Excel, throws when it has none.</summary>
        Public ReadOnly Property Type As Integer
            Get
                Return CInt(Stored().Split(","c)(0))
            End Get
        End Property
        Public ReadOnly Property Formula1 As String
            Get
                Return Stored().Substring(Stored().IndexOf(","c) + 1)
            End Get
        End Property
        Private Function Stored() As String
            Dim c As CCell = m_Range.FirstCell(False)
            If c Is Nothing OrElse c.Validation Is Nothing Then Throw XlError("The cell has no validation.")
            Return c.Validation
        End Function
    End Class

    ''' <summary>The fill of a range or of a style; a cell without its own colour shows its style's.</summary>
    Public Class Interior
        Private ReadOnly m_Range As Range
        Private ReadOnly m_Style As Style
        Friend Sub New(aRange As Range, Optional aStyle As Style = Nothing)
            m_Range = aRange : m_Style = aStyle
        End Sub
        ''' <summary>Takes an OLE colour number or a System.Drawing.Color.</summary>
        Public Property Color As Object
            Get
                ' Only the first cell is read, so for a range whose cells have different fills
                ' this stub returns that cell's colour (or its style's), where Excel returns Null.
                If m_Style IsNot Nothing Then Return If(m_Style.m_Color, 16777215)
                Dim c As CCell = m_Range.FirstCell(False)
                If c IsNot Nothing AndAlso c.Color IsNot Nothing Then Return c.Color
                Return If(m_Range.m_Sheet.m_Book.GetStyle(If(c Is Nothing, "Normal", c.Style)).m_Color, 16777215)
            End Get
            Set(value As Object)
                If TypeOf value Is System.Drawing.Color Then value = System.Drawing.ColorTranslator.ToOle(DirectCast(value, System.Drawing.Color))
                If m_Style IsNot Nothing Then m_Style.m_Color = CInt(value) Else m_Range.ForEachCell(Sub(c) c.Color = CInt(value), True)
            End Set
        End Property
        Public Property ColorIndex As Object
            Get
                ' Excel keeps Color and ColorIndex in step, so setting one changes the other. Here
                ' the two are stored apart: ColorIndex reads back only what was set through it, or
                ' xlColorIndexNone (-4142) when the first cell has no entry.
                Dim c As CCell = m_Range.FirstCell(False)
                Return If(c Is Nothing, -4142, c.ColorIndex)
            End Get
            Set(value As Object)
                m_Range.ForEachCell(Sub(c) c.ColorIndex = value, True)
            End Set
        End Property
    End Class
End Namespace
