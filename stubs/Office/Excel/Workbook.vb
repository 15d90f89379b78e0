' Stand-in for Excel's Workbook, Workbooks, Sheets and Windows (Microsoft.Office.Interop.Excel): sheets with code
' names, names, styles, document properties, cached data, protection, save and open, and the workbook events.
Namespace Microsoft.Office.Interop.Excel
    Public Class Workbook
        Private ReadOnly m_App As Application
        Friend ReadOnly m_Sheets As New List(Of Object)
        Friend ReadOnly m_Names As Names
        Friend ReadOnly m_Styles As Styles
        Friend ReadOnly m_PivotCaches As New List(Of PivotCache)
        Friend m_Name As String
        Friend m_Path As String = ""
        Friend m_Password As String
        Friend m_ActiveSheet As Object
        Private ReadOnly m_Properties As New Microsoft.Office.Core.DocumentProperties()

        Public Event Open()
        Public Event ActivateEvent()
        Public Event Deactivate()
        Public Event BeforeSave(SaveAsUI As Boolean, ByRef Cancel As Boolean)
        Public Event AfterSave(Success As Boolean)
        Public Event BeforeClose(ByRef Cancel As Boolean)
        Public Event NewSheet(Sh As Object)
        Public Event SheetActivate(Sh As Object)
        Public Event SheetChange(Sh As Object, Target As Range)
        Public Event SheetSelectionChange(Sh As Object, Target As Range)
        Public Event SheetBeforeRightClick(Sh As Object, Target As Range, ByRef Cancel As Boolean)

        Friend Sub New(aApp As Application, aName As String)
            m_App = aApp : m_Name = aName
            m_Names = New Names(Me)
            m_Styles = New Styles(Me)
        End Sub

        Public ReadOnly Property Application As Application
            Get
                Return m_App
            End Get
        End Property

        Public ReadOnly Property Name As String
            Get
                Return m_Name
            End Get
        End Property

        Public ReadOnly Property Path As String
            Get
                Return m_Path
            End Get
        End Property

        Public ReadOnly Property FullName As String
            Get
                Return If(m_Path = "", m_Name, IO.Path.Combine(m_Path, m_Name))
            End Get
        End Property

        Public ReadOnly Property FullNameURLEncoded As String
            Get
                Return Uri.EscapeUriString(FullName)
            End Get
        End Property

        Public ReadOnly Property Worksheets As Sheets
            Get
                Return New Sheets(Me, GetType(Worksheet))
            End Get
        End Property

        Public ReadOnly Property Sheets As Sheets
            Get
                Return New Sheets(Me, Nothing)
            End Get
        End Property

        Public ReadOnly Property Charts As Sheets
            Get
                Return New Sheets(Me, GetType(Chart))
            End Get
        End Property

        Public ReadOnly Property Names As Names
            Get
                Return m_Names
            End Get
        End Property

        Public ReadOnly Property Styles As Styles
            Get
                Return m_Styles
            End Get
        End Property

        Public ReadOnly Property CustomDocumentProperties As Object
            Get
                Return m_Properties
            End Get
        End Property

        ''' <summary>The [Cached] data of the VSTO host item, kept with the file.</summary>
        Friend ReadOnly Property CachedData As New Dictionary(Of String, String)

        Public ReadOnly Property ActiveSheet As Object
            Get
                Return m_ActiveSheet
            End Get
        End Property

        Public ReadOnly Property ActiveChart As Chart
            Get
                Return TryCast(m_ActiveSheet, Chart)
            End Get
        End Property

        Public ReadOnly Property Windows As Windows
            Get
                Return New Windows(Me)
            End Get
        End Property

        Public Function PivotCaches() As PivotCaches
            Return New PivotCaches(Me)
        End Function

        Public ReadOnly Property ProtectStructure As Boolean
            Get
                Return m_Password IsNot Nothing
            End Get
        End Property

        Public Sub Protect(Optional Password As Object = Nothing, Optional [Structure] As Object = Nothing, Optional Windows As Object = Nothing)
            ' The Windows argument is ignored here, so only the structure is protected; Excel also
            ' protects the workbook windows when Windows is True.
            If m_Password Is Nothing AndAlso (IsOmitted([Structure]) OrElse CBool([Structure])) Then m_Password = If(IsOmitted(Password), "", CStr(Password))
        End Sub

        Public Sub Unprotect(Optional Password As Object = Nothing)
            If m_Password Is Nothing Then Return
            If m_Password <> If(IsOmitted(Password), "", CStr(Password)) Then Throw XlError("The password you supplied is not correct.")
            m_Password = Nothing
        End Sub

        Public Sub Activate()
            m_App.ActivateWorkbook(Me)
        End Sub

        ''' <summary>Raises the activation events again, as Excel does when it shows the window of a workbook it has opened (for the start program).</summary>
        Public Sub RaiseActivate()
            m_App.ActivateWorkbook(Me, True)
        End Sub

        ''' <summary>Prints the visible worksheets (From/To count sheets as pages).</summary>
        Public Function PrintOut(Optional From As Object = Nothing, Optional [To] As Object = Nothing, Optional Copies As Object = Nothing, Optional Preview As Object = Nothing, Optional ActivePrinter As Object = Nothing, Optional PrintToFile As Object = Nothing, Optional Collate As Object = Nothing, Optional PrToFileName As Object = Nothing, Optional IgnorePrintAreas As Object = Nothing) As Object
            Dim lSheets As List(Of Worksheet) = m_Sheets.OfType(Of Worksheet)().Where(Function(s) s.Visible = XlSheetVisibility.xlSheetVisible).ToList()
            ' Copies, Preview, ActivePrinter, PrintToFile, Collate, PrToFileName and
            ' IgnorePrintAreas are ignored in this stub, so each selected sheet prints once
            ' through Worksheet.PrintOut; Excel honours these arguments.
            Dim lFrom As Integer = If(IsOmitted(From), 1, CInt(From)), lTo As Integer = If(IsOmitted([To]), lSheets.Count, CInt([To]))
            For i As Integer = Math.Max(1, lFrom) To Math.Min(lTo, lSheets.Count)
                lSheets(i - 1).PrintOut()
            Next
            Return True
        End Function

        ''' <summary>Writes the workbook to another file; the workbook keeps its name and raises no events.</summary>
        Public Sub SaveCopyAs(Optional Filename As Object = Nothing)
            CWorkbookFile.Write(Me, IO.Path.GetFullPath(CStr(Filename)))
        End Sub

        Public Sub Save()
            ' A workbook that has never been saved is written under its bare name, such as "Book1"
            ' with no extension, in the current directory, where Excel would show the Save As
            ' dialog.
            SaveCore(If(m_Path = "", IO.Path.Combine(Environment.CurrentDirectory, m_Name), FullName), m_Path = "")
        End Sub

        Public Sub SaveAs(Optional Filename As Object = Nothing, Optional FileFormat As Object = Nothing, Optional Password As Object = Nothing, Optional WriteResPassword As Object = Nothing, Optional ReadOnlyRecommended As Object = Nothing, Optional CreateBackup As Object = Nothing, Optional AccessMode As Object = Nothing, Optional ConflictResolution As Object = Nothing, Optional AddToMru As Object = Nothing, Optional TextCodepage As Object = Nothing, Optional TextVisualLayout As Object = Nothing, Optional Local As Object = Nothing)
            ' Only Filename is used here. FileFormat, the passwords, CreateBackup and the other
            ' arguments are ignored, and the file is always written in the XML layout of
            ' CWorkbookFile, where Excel writes the format that FileFormat names.
            SaveCore(IO.Path.GetFullPath(If(IsOmitted(Filename), FullName, CStr(Filename))), False)
        End Sub

        ''' <summary>Raises BeforeSave (SaveAsUI when Excel would ask for a name; a handler may save again, or cancel), writes the file, raises AfterSave.</summary>
        Private Sub SaveCore(aPath As String, aSaveAsUI As Boolean)
            Dim lCancel As Boolean = False
            If m_App.EnableEvents Then
                RaiseEvent BeforeSave(aSaveAsUI, lCancel)
                m_App.OnWorkbookBeforeSave(Me, aSaveAsUI, lCancel)
            End If
            If lCancel Then Return
            Dim lSuccess As Boolean = False
            Try
                CWorkbookFile.Write(Me, aPath)
                m_Path = IO.Path.GetDirectoryName(aPath) : m_Name = IO.Path.GetFileName(aPath)
                lSuccess = True
            Finally
                If m_App.EnableEvents Then
                    RaiseEvent AfterSave(lSuccess)
                    m_App.OnWorkbookAfterSave(Me, lSuccess)
                End If
            End Try
        End Sub

        ''' <summary>Raises BeforeClose (cancellable), saves when asked and removes the workbook.</summary>
        Public Sub Close(Optional SaveChanges As Object = Nothing, Optional Filename As Object = Nothing, Optional RouteWorkbook As Object = Nothing)
            Dim lCancel As Boolean = False
            If m_App.EnableEvents Then
                RaiseEvent BeforeClose(lCancel)
                m_App.OnWorkbookBeforeClose(Me, lCancel)
            End If
            If lCancel Then Return
            ' When SaveChanges is omitted, the workbook is closed without saving and without a
            ' prompt; Excel would ask when there are unsaved changes. RouteWorkbook is ignored.
            If Not IsOmitted(SaveChanges) AndAlso CBool(SaveChanges) Then
                If IsOmitted(Filename) Then Save() Else SaveAs(Filename)
            End If
            m_App.RemoveWorkbook(Me)
        End Sub

        Public Sub RaiseSheetChange(Target As Range)
            If Not m_App.EnableEvents Then Return
            RaiseEvent SheetChange(Target.m_Sheet, Target)
            m_App.OnSheetChange(Target.m_Sheet, Target)
        End Sub

        Public Function RaiseBeforeRightClick(Target As Range) As Boolean
            Dim lCancel As Boolean = False
            If Not m_App.EnableEvents Then Return False
            RaiseEvent SheetBeforeRightClick(Target.m_Sheet, Target, lCancel)
            m_App.OnSheetBeforeRightClick(Target.m_Sheet, Target, lCancel)
            Return lCancel
        End Function

        Friend Sub RaiseSelectionChange(aTarget As Range)
            If Not m_App.EnableEvents Then Return
            RaiseEvent SheetSelectionChange(aTarget.m_Sheet, aTarget)
            m_App.OnSheetSelectionChange(aTarget.m_Sheet, aTarget)
        End Sub

        Friend Sub RaiseWorkbookEvent(aOpen As Boolean, aActivate As Boolean)
            If Not m_App.EnableEvents Then Return
            If aOpen Then RaiseEvent Open()
            If aActivate Then RaiseEvent ActivateEvent()
            If Not aOpen AndAlso Not aActivate Then RaiseEvent Deactivate()
        End Sub

        Friend ReadOnly Property ActiveSheetObject As Object
            Get
                Return m_ActiveSheet
            End Get
        End Property

        Friend Sub ActivateSheet(aSheet As Object)
            If m_App.ActiveWorkbook IsNot Me Then Activate()
            If m_ActiveSheet Is aSheet Then Return
            m_ActiveSheet = aSheet
            If Not m_App.EnableEvents Then Return
            RaiseEvent SheetActivate(aSheet)
            m_App.OnSheetActivate(aSheet)
        End Sub

        Friend Function FindSheet(aName As String) As Object
            Return m_Sheets.FirstOrDefault(Function(s) String.Equals(SheetName(s), aName, StringComparison.OrdinalIgnoreCase))
        End Function

        Friend Shared Function SheetName(aSheet As Object) As String
            Return If(TypeOf aSheet Is Worksheet, DirectCast(aSheet, Worksheet).Name, DirectCast(aSheet, Chart).Name)
        End Function

        Friend Function NewCodeName() As String
            Dim n As Integer = 1
            While m_Sheets.OfType(Of Worksheet)().Any(Function(s) String.Equals(s.CodeName, "Sheet" & n, StringComparison.OrdinalIgnoreCase))
                n += 1
            End While
            Return "Sheet" & n
        End Function

        Friend Function NewSheetName(aPrefix As String) As String
            Dim n As Integer = 1
            While FindSheet(aPrefix & n) IsNot Nothing
                n += 1
            End While
            Return aPrefix & n
        End Function

        ''' <summary>Puts a new sheet at the 0-based position, activates it and raises NewSheet.</summary>
        Friend Sub InsertSheet(aSheet As Object, aPos As Integer)
            If ProtectStructure Then Throw XlError("Workbook is protected and cannot be changed.")
            m_Sheets.Insert(Math.Max(0, Math.Min(aPos, m_Sheets.Count)), aSheet)
            ActivateSheet(aSheet)
            If Not m_App.EnableEvents Then Return
            RaiseEvent NewSheet(aSheet)
            m_App.OnWorkbookNewSheet(Me, aSheet)
        End Sub

        Friend Sub RemoveSheet(aSheet As Object)
            If ProtectStructure Then Throw XlError("Workbook is protected and cannot be changed.")
            If m_Sheets.OfType(Of Worksheet)().Count(Function(s) s.Visible = XlSheetVisibility.xlSheetVisible) <= 1 AndAlso TypeOf aSheet Is Worksheet AndAlso DirectCast(aSheet, Worksheet).Visible = XlSheetVisibility.xlSheetVisible Then Throw XlError("A workbook must contain at least one visible worksheet.")
            m_Sheets.Remove(aSheet)
            If TypeOf aSheet Is Worksheet Then DirectCast(aSheet, Worksheet).m_Deleted = True
            If m_ActiveSheet Is aSheet Then ActivateSheet(m_Sheets.FirstOrDefault())
            Recalculate(Nothing)
        End Sub

        Friend Function GetStyle(aName As String) As Style
            Return m_Styles.Get(aName)
        End Function

        ''' <summary>Evaluates one formula cell and notes what it refers to.</summary>
        Friend Sub Evaluate(aSheet As Worksheet, aRow As Integer, aCol As Integer, aCell As CCell)
            aCell.Refs = New List(Of Range)
            Try
                aCell.Value = CFormula.Evaluate(aSheet, aCell.Formula.Substring(1), aCell.Refs)
                aCell.IsError = False
            Catch ex As CFormulaError
                aCell.Value = ErrValue(ex.Code) : aCell.IsError = True
            End Try
        End Sub

        ''' <summary>The formula cells that depend on the range, directly or through others, in calculation order.</summary>
        Friend Function DependentsOf(aRange As Range) As List(Of Tuple(Of Worksheet, Integer, Integer))
            Dim lResult As New List(Of Tuple(Of Worksheet, Integer, Integer))
            Dim lFormulas = m_Sheets.OfType(Of Worksheet)().SelectMany(Function(s) s.m_Cells.Where(Function(kv) kv.Value.Refs IsNot Nothing AndAlso kv.Value.Refs.Count > 0).
                Select(Function(kv) Tuple.Create(s, CInt(kv.Key \ MaxCols) + 1, CInt(kv.Key Mod MaxCols) + 1, kv.Value))).ToList()
            If lFormulas.Count = 0 Then Return lResult
            Dim lFrontier As New Queue(Of Tuple(Of Worksheet, CellRect))(aRange.m_Areas.Select(Function(a) Tuple.Create(aRange.m_Sheet, a)))
            Dim lSeen As New HashSet(Of CCell)
            While lFrontier.Count > 0
                Dim f = lFrontier.Dequeue()
                For Each x In lFormulas
                    If lSeen.Contains(x.Item4) OrElse Not x.Item4.Refs.Any(Function(r) r.m_Sheet Is f.Item1 AndAlso r.m_Areas.Any(Function(a) a.Overlaps(f.Item2))) Then Continue For
                    lSeen.Add(x.Item4)
                    lResult.Add(Tuple.Create(x.Item1, x.Item2, x.Item3))
                    lFrontier.Enqueue(Tuple.Create(x.Item1, New CellRect(x.Item2, x.Item3, x.Item2, x.Item3)))
                Next
            End While
            Return lResult
        End Function

        Friend Sub CellChanged(aSheet As Worksheet, aRow As Integer, aCol As Integer)
            If m_App.Calculation = XlCalculation.xlCalculationManual Then Return
            For Each d In DependentsOf(New Range(aSheet, New CellRect(aRow, aCol, aRow, aCol)))
                Dim c As CCell = d.Item1.GetCell(d.Item2, d.Item3, False)
                If c IsNot Nothing AndAlso c.Formula IsNot Nothing Then Evaluate(d.Item1, d.Item2, d.Item3, c)
            Next
        End Sub

        ''' <summary>Evaluates every formula of the sheet (or of all sheets), in order of position.</summary>
        Friend Sub Recalculate(aSheet As Worksheet)
            For Each s As Worksheet In m_Sheets.OfType(Of Worksheet)().Where(Function(x) aSheet Is Nothing OrElse x Is aSheet).ToList()
                For Each kv In s.m_Cells.Where(Function(x) x.Value.Formula IsNot Nothing).OrderBy(Function(x) x.Key).ToList()
                    Evaluate(s, CInt(kv.Key \ MaxCols) + 1, CInt(kv.Key Mod MaxCols) + 1, kv.Value)
                Next
            Next
        End Sub
    End Class

    Public Class Workbooks
        Implements IEnumerable
        Private ReadOnly m_App As Application
        Friend ReadOnly m_List As New List(Of Workbook)

        Friend Sub New(aApp As Application)
            m_App = aApp
        End Sub

        Public ReadOnly Property Count As Integer
            Get
                Return m_List.Count
            End Get
        End Property

        Default Public ReadOnly Property Item(Index As Object) As Workbook
            Get
                If TypeOf Index Is String Then
                    Dim wb As Workbook = m_List.FirstOrDefault(Function(x) String.Equals(x.Name, CStr(Index), StringComparison.OrdinalIgnoreCase))
                    If wb Is Nothing Then Throw XlError("Subscript out of range")
                    Return wb
                End If
                If CInt(Index) < 1 OrElse CInt(Index) > m_List.Count Then Throw XlError("Subscript out of range")
                Return m_List(CInt(Index) - 1)
            End Get
        End Property

        Friend Function AddEmpty() As Workbook
            Dim n As Integer = 1
            While m_List.Any(Function(x) x.Name.StartsWith("Book" & n & ".") OrElse x.Name = "Book" & n)
                n += 1
            End While
            Dim wb As New Workbook(m_App, "Book" & n)
            m_List.Add(wb)
            wb.Activate()
            Return wb
        End Function

        ''' <summary>A new workbook with Application.SheetsInNewWorkbook sheets; it becomes the active one.</summary>
        Public Function Add(Optional Template As Object = Nothing) As Workbook
            ' Template is ignored here; Excel would base the new workbook on the given template
            ' file or sheet type.
            Dim wb As Workbook = AddEmpty()
            For i As Integer = 1 To Math.Max(1, m_App.SheetsInNewWorkbook)
                wb.m_Sheets.Add(New Worksheet(wb, "Sheet" & i, "Sheet" & i))
            Next
            wb.m_ActiveSheet = wb.m_Sheets(0)
            Return wb
        End Function

        ''' <summary>Reads a workbook file written by Save/SaveAs (or returns it when it is open already) and raises WorkbookOpen.</summary>
        Public Function Open(Filename As String, Optional UpdateLinks As Object = Nothing, Optional [ReadOnly] As Object = Nothing, Optional Format As Object = Nothing, Optional Password As Object = Nothing, Optional WriteResPassword As Object = Nothing, Optional IgnoreReadOnlyRecommended As Object = Nothing, Optional Origin As Object = Nothing, Optional Delimiter As Object = Nothing, Optional Editable As Object = Nothing, Optional Notify As Object = Nothing, Optional Converter As Object = Nothing, Optional AddToMru As Object = Nothing, Optional Local As Object = Nothing, Optional CorruptLoad As Object = Nothing) As Workbook
            ' Only Filename is used. ReadOnly, Password, Format and the other arguments are
            ' ignored by this stub, so a workbook always opens editable.
            Dim lPath As String = IO.Path.GetFullPath(Filename)
            Dim wb As Workbook = m_List.FirstOrDefault(Function(x) String.Equals(x.FullName, lPath, StringComparison.OrdinalIgnoreCase))
            If wb IsNot Nothing Then Return wb
            If Not IO.File.Exists(lPath) Then Throw XlError("'" & Filename & "' could not be found.")
            wb = New Workbook(m_App, IO.Path.GetFileName(lPath)) With {.m_Path = IO.Path.GetDirectoryName(lPath)}
            CWorkbookFile.Read(wb, lPath)
            m_List.Add(wb)
            wb.Activate()
            wb.RaiseWorkbookEvent(True, False)
            m_App.OnWorkbookOpen(wb)
            Return wb
        End Function

        Public Function GetEnumerator() As IEnumerator Implements IEnumerable.GetEnumerator
            Return m_List.ToList().GetEnumerator()
        End Function
    End Class

    ''' <summary>The sheets of a workbook, all of them or only the worksheets or charts; 1-based, by index or name.</summary>
    Public Class Sheets
        Implements IEnumerable
        Private ReadOnly m_Book As Workbook
        Private ReadOnly m_Kind As Type

        Friend Sub New(aBook As Workbook, aKind As Type)
            m_Book = aBook : m_Kind = aKind
        End Sub

        Private ReadOnly Property List As List(Of Object)
            Get
                Return m_Book.m_Sheets.Where(Function(s) m_Kind Is Nothing OrElse m_Kind.IsInstanceOfType(s)).ToList()
            End Get
        End Property

        Public ReadOnly Property Count As Integer
            Get
                Return List.Count
            End Get
        End Property

        Default Public ReadOnly Property Item(Index As Object) As Object
            Get
                Dim l As List(Of Object) = List
                If TypeOf Index Is String Then
                    Dim s As Object = l.FirstOrDefault(Function(x) String.Equals(Workbook.SheetName(x), CStr(Index), StringComparison.OrdinalIgnoreCase))
                    If s Is Nothing Then Throw XlError("Subscript out of range")
                    Return s
                End If
                If CInt(Index) < 1 OrElse CInt(Index) > l.Count Then Throw XlError("Subscript out of range")
                Return l(CInt(Index) - 1)
            End Get
        End Property

        ''' <summary>Adds a worksheet (a chart for Charts) before or after a sheet, or before the active one.</summary>
        Public Function Add(Optional Before As Object = Nothing, Optional After As Object = Nothing, Optional Count As Object = Nothing, Optional Type As Object = Nothing) As Object
            ' The Type argument is ignored. The kind of sheet depends only on the collection Add
            ' is called on, so a chart is added only through Charts; Excel also adds a chart when
            ' Sheets.Add is given xlChart.
            Dim lPos As Integer = If(Not IsOmitted(Before), m_Book.m_Sheets.IndexOf(Before), If(Not IsOmitted(After), m_Book.m_Sheets.IndexOf(After) + 1, Math.Max(0, m_Book.m_Sheets.IndexOf(m_Book.m_ActiveSheet))))
            Dim lSheet As Object = Nothing
            For i As Integer = 1 To If(IsOmitted(Count), 1, CInt(Count))
                If m_Kind Is GetType(Chart) Then
                    lSheet = New Chart(m_Book, m_Book.NewSheetName("Chart"))
                Else
                    lSheet = New Worksheet(m_Book, m_Book.NewSheetName("Sheet"), m_Book.NewCodeName())
                End If
                m_Book.InsertSheet(lSheet, lPos)
            Next
            Return lSheet
        End Function

        Public Function GetEnumerator() As IEnumerator Implements IEnumerable.GetEnumerator
            Return List.GetEnumerator()
        End Function
    End Class

    Public Class Styles
        Implements IEnumerable
        Private ReadOnly m_Book As Workbook
        Private ReadOnly m_List As New List(Of Style)

        Friend Sub New(aBook As Workbook)
            m_Book = aBook
            m_List.Add(New Style(Me, "Normal"))
        End Sub

        Public Function Add(Name As String, Optional BasedOn As Object = Nothing) As Style
            If m_List.Any(Function(s) String.Equals(s.Name, Name, StringComparison.OrdinalIgnoreCase)) Then Throw XlError("Style already exists.")
            ' BasedOn is ignored here, so the new style starts with default formatting; Excel
            ' takes the new style's format from the given range.
            Dim st As New Style(Me, Name)
            m_List.Add(st)
            Return st
        End Function

        Default Public ReadOnly Property Item(Index As Object) As Style
            Get
                Dim st As Style = If(TypeOf Index Is String, m_List.FirstOrDefault(Function(s) String.Equals(s.Name, CStr(Index), StringComparison.OrdinalIgnoreCase)),
                    If(CInt(Index) >= 1 AndAlso CInt(Index) <= m_List.Count, m_List(CInt(Index) - 1), Nothing))
                If st Is Nothing Then Throw XlError("Unable to get the Item property of the Styles class")
                Return st
            End Get
        End Property

        Public ReadOnly Property Count As Integer
            Get
                Return m_List.Count
            End Get
        End Property

        ''' <summary>The style of that name, made (locked, like Normal) when a cell first uses it.</summary>
        Friend Function [Get](aName As String) As Style
            Dim st As Style = m_List.FirstOrDefault(Function(s) String.Equals(s.Name, aName, StringComparison.OrdinalIgnoreCase))
            Return If(st, Add(aName))
        End Function

        Friend Sub Remove(aStyle As Style)
            m_List.Remove(aStyle)
            For Each c As CCell In m_Book.m_Sheets.OfType(Of Worksheet)().SelectMany(Function(s) s.m_Cells.Values).Where(Function(x) String.Equals(x.Style, aStyle.Name, StringComparison.OrdinalIgnoreCase))
                c.Style = "Normal"
            Next
        End Sub

        Public Function GetEnumerator() As IEnumerator Implements IEnumerable.GetEnumerator
            Return m_List.ToList().GetEnumerator()
        End Function
    End Class

    Public Class Windows
        Private ReadOnly m_Book As Workbook
        Friend Sub New(aBook As Workbook)
            m_Book = aBook
        End Sub
        Default Public ReadOnly Property Item(Index As Object) As Window
            Get
                ' Each workbook has exactly one window in this stub, reachable by index 1 or by
                ' the workbook's name, and a new Window object is made on each access; Excel's
                ' Windows can hold several windows of a workbook.
                If Not Equals(Index, 1) AndAlso Not String.Equals(CStr(Index), m_Book.Name, StringComparison.OrdinalIgnoreCase) Then Throw XlError("Subscript out of range")
                Return New Window(m_Book)
            End Get
        End Property
    End Class

    Public Class Window
        Private ReadOnly m_Book As Workbook
        Friend Sub New(aBook As Workbook)
            m_Book = aBook
        End Sub
        ''' <summary>
        ''' Activate is the only member of Window in this stub.
        ''' </summary>
        Public Function Activate() As Object
            m_Book.Activate()
            Return True
        End Function
    End Class
End Namespace
