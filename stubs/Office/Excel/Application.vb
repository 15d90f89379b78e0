' Stand-in for Excel's Application (Microsoft.Office.Interop.Excel): workbooks, active objects, selection, ranges by
' address, macros run on the macro module, key bindings, prompts, application state and the application events.
Imports System.Reflection

Namespace Microsoft.Office.Interop.Excel
    Public Class Application
        Private ReadOnly m_Workbooks As Workbooks
        Private ReadOnly m_OnKeys As New Dictionary(Of String, String)(StringComparer.OrdinalIgnoreCase)
        Private ReadOnly m_CommandBars As New Microsoft.Office.Core.CommandBars()
        Private m_ActiveWorkbook As Workbook
        Private m_Calculation As XlCalculation = XlCalculation.xlCalculationAutomatic
        Friend m_LastFind As Object()
        Friend m_Undo As List(Of Tuple(Of Worksheet, Long, CCell))

        Public Event WorkbookOpen(Wb As Workbook)
        Public Event WorkbookActivate(Wb As Workbook)
        Public Event WorkbookDeactivate(Wb As Workbook)
        Public Event WorkbookBeforeSave(Wb As Workbook, SaveAsUI As Boolean, ByRef Cancel As Boolean)
        Public Event WorkbookAfterSave(Wb As Workbook, Success As Boolean)
        Public Event WorkbookBeforeClose(Wb As Workbook, ByRef Cancel As Boolean)
        Public Event WorkbookNewSheet(Wb As Workbook, Sh As Object)
        Public Event SheetActivate(Sh As Object)
        Public Event SheetChange(Sh As Object, Target As Range)
        Public Event SheetSelectionChange(Sh As Object, Target As Range)
        Public Event SheetBeforeRightClick(Sh As Object, Target As Range, ByRef Cancel As Boolean)

        Public Sub New()
            m_Workbooks = New Workbooks(Me)
        End Sub

        ''' <summary>The workbook's macros: Run and cell formulas call its public methods by name.</summary>
        Public Property MacroModule As Object
        ''' <summary>Answers InputBox: (prompt, title, default) to the text entered, or Nothing for Cancel.</summary>
        Public Property InputBoxHandler As Func(Of String, String, String, String)
        ''' <summary>Answers GetSaveAsFilename: (initial name, file filter) to a path, or Nothing for Cancel.</summary>
        Public Property SaveAsFilenameHandler As Func(Of String, String, String)

        Public Property Cursor As XlMousePointer = XlMousePointer.xlDefault
        Public Property ScreenUpdating As Boolean = True
        Public Property EnableEvents As Boolean = True
        Public Property DisplayAlerts As Boolean = True
        Public Property DisplayStatusBar As Boolean = True
        Public Property StatusBar As Object = False
        Public Property Caption As String = "Microsoft Excel"
        Public Property SheetsInNewWorkbook As Integer = 3
        Public Property Interactive As Boolean = True
        ''' <summary>What PrintOut printed, one text per sheet.</summary>
        Public ReadOnly Property PrintedPages As New List(Of String)

        ''' <summary>
        ''' This is always True in this stub, whereas Excel gives False while a cell is being
        ''' edited.
        ''' </summary>
        Public ReadOnly Property Ready As Boolean
            Get
                Return True
            End Get
        End Property

        Public Property Calculation As XlCalculation
            Get
                Return m_Calculation
            End Get
            Set(value As XlCalculation)
                Dim lWasManual As Boolean = m_Calculation = XlCalculation.xlCalculationManual
                m_Calculation = value
                If lWasManual AndAlso value <> XlCalculation.xlCalculationManual Then Calculate()
            End Set
        End Property

        Public Sub Calculate()
            For Each wb As Workbook In m_Workbooks.m_List.ToList()
                wb.Recalculate(Nothing)
            Next
        End Sub

        Public ReadOnly Property CommandBars As Microsoft.Office.Core.CommandBars
            Get
                Return m_CommandBars
            End Get
        End Property

        Public ReadOnly Property Workbooks As Workbooks
            Get
                Return m_Workbooks
            End Get
        End Property

        Public ReadOnly Property ActiveWorkbook As Workbook
            Get
                Return m_ActiveWorkbook
            End Get
        End Property

        Public ReadOnly Property ActiveSheet As Object
            Get
                Return If(m_ActiveWorkbook Is Nothing, Nothing, m_ActiveWorkbook.m_ActiveSheet)
            End Get
        End Property

        Private ReadOnly Property ActiveWorksheet As Worksheet
            Get
                Dim ws As Worksheet = TryCast(ActiveSheet, Worksheet)
                If ws Is Nothing Then Throw XlError("No active worksheet.")
                Return ws
            End Get
        End Property

        Public ReadOnly Property ActiveCell As Range
            Get
                Dim ws As Worksheet = TryCast(ActiveSheet, Worksheet)
                Return If(ws Is Nothing, Nothing, ws.m_ActiveCell)
            End Get
        End Property

        ''' <summary>The selected Range of the active worksheet; on a chart sheet the chart.</summary>
        Public ReadOnly Property Selection As Object
            Get
                Dim ws As Worksheet = TryCast(ActiveSheet, Worksheet)
                Return If(ws Is Nothing, ActiveSheet, ws.m_Selection)
            End Get
        End Property

        Public ReadOnly Property Names As Names
            Get
                Return m_ActiveWorkbook.Names
            End Get
        End Property

        Public ReadOnly Property Cells(Optional RowIndex As Object = Nothing, Optional ColumnIndex As Object = Nothing) As Range
            Get
                Return ActiveWorksheet.Cells(RowIndex, ColumnIndex)
            End Get
        End Property

        Public ReadOnly Property Range(Cell1 As Object, Optional Cell2 As Object = Nothing) As Range
            Get
                If TypeOf Cell1 Is Range Then Return DirectCast(Cell1, Range).m_Sheet.Range(Cell1, Cell2)
                Dim r As Range = ParseRange(ActiveWorksheet, CStr(Cell1))
                Return If(IsOmitted(Cell2), r, r.m_Sheet.Range(r, Cell2))
            End Get
        End Property

        ''' <summary>Parses an address ("B2", "'Sheet'!$A$1:$B$2,C3") or a name; throws COMException when it is none.</summary>
        Friend Function ParseRange(aSheet As Worksheet, aText As String) As Range
            Dim r As Range = TryParseRange(aSheet.m_Book, aSheet, aText)
            If r Is Nothing Then
                Dim n As Name = aSheet.m_Book.m_Names.Find(aText.Trim(), aSheet)
                If n IsNot Nothing AndAlso n.Target IsNot Nothing Then Return n.Target
                Throw XlError("Method 'Range' of object '_Global' failed")
            End If
            Return r
        End Function

        Friend Function TryParseRange(aBook As Workbook, aSheet As Worksheet, aText As String) As Range
            If String.IsNullOrWhiteSpace(aText) Then Return Nothing
            Dim lSheet As Worksheet = Nothing
            Dim lAreas As New List(Of CellRect)
            For Each lPart As String In aText.Split(","c)
                Dim lSheetName As String = Nothing
                Dim lRef As String = SplitSheet(lPart.Trim(), lSheetName)
                Dim s As Worksheet = If(lSheetName Is Nothing, aSheet, TryCast(aBook.FindSheet(lSheetName), Worksheet))
                Dim lRect As CellRect
                If s Is Nothing OrElse lSheet IsNot Nothing AndAlso s IsNot lSheet OrElse Not TryParseRect(lRef, lRect) Then Return Nothing
                lSheet = s
                lAreas.Add(lRect)
            Next
            Return New Range(lSheet, lAreas)
        End Function

        Public Function Intersect(Arg1 As Range, Arg2 As Range, ParamArray Args() As Object) As Range
            Dim lResult As Range = Arg1
            For Each r As Range In {Arg2}.Concat(Args.Where(Function(a) Not IsOmitted(a)).Cast(Of Range)())
                ' Ranges on different sheets give Nothing here, while Excel raises a run-time
                ' error for them.
                If lResult Is Nothing OrElse r.m_Sheet IsNot lResult.m_Sheet Then Return Nothing
                Dim lAreas As New List(Of CellRect)
                For Each a As CellRect In lResult.m_Areas
                    For Each b As CellRect In r.m_Areas
                        If a.Overlaps(b) Then lAreas.Add(New CellRect(Math.Max(a.R1, b.R1), Math.Max(a.C1, b.C1), Math.Min(a.R2, b.R2), Math.Min(a.C2, b.C2)))
                    Next
                Next
                lResult = If(lAreas.Count = 0, Nothing, New Range(r.m_Sheet, lAreas))
            Next
            Return lResult
        End Function

        Public Function Union(Arg1 As Range, Arg2 As Range, ParamArray Args() As Object) As Range
            Dim lAll As List(Of Range) = {Arg1, Arg2}.Concat(Args.Where(Function(a) Not IsOmitted(a)).Cast(Of Range)()).ToList()
            If lAll.Any(Function(r) r.m_Sheet IsNot Arg1.m_Sheet) Then Throw XlError("Method 'Union' of object '_Application' failed")
            Return New Range(Arg1.m_Sheet, lAll.SelectMany(Function(r) r.m_Areas).ToList())
        End Function

        ''' <summary>Asks through InputBoxHandler; Type 8 gives a Range; Cancel (or no handler) gives False.</summary>
        Public Function InputBox(Prompt As String, Optional Title As Object = Nothing, Optional [Default] As Object = Nothing, Optional Left As Object = Nothing, Optional Top As Object = Nothing, Optional HelpFile As Object = Nothing, Optional HelpContextID As Object = Nothing, Optional Type As Object = Nothing) As Object
            Dim lAnswer As String = If(InputBoxHandler Is Nothing, Nothing, InputBoxHandler(Prompt, If(IsOmitted(Title), "Input", CStr(Title)), If(IsOmitted([Default]), "", CStr([Default]))))
            If lAnswer Is Nothing Then Return False
            ' Only Type 8 and Type 1 are converted here, and any other Type, such as 4 for a
            ' Boolean, gives the raw text, while Excel returns a value of the requested type. A
            ' non-numeric answer to Type 1 throws InvalidCastException from CDbl, where Excel
            ' would prompt again. Left, Top, HelpFile and HelpContextID are ignored.
            If Not IsOmitted(Type) AndAlso CInt(Type) = 8 Then Return Range(lAnswer.TrimStart("="c))
            If Not IsOmitted(Type) AndAlso CInt(Type) = 1 Then Return CDbl(lAnswer)
            Return lAnswer
        End Function

        Public Function GetSaveAsFilename(Optional InitialFilename As Object = Nothing, Optional FileFilter As Object = Nothing, Optional FilterIndex As Object = Nothing, Optional Title As Object = Nothing, Optional ButtonText As Object = Nothing) As Object
            Dim lAnswer As String = If(SaveAsFilenameHandler Is Nothing, Nothing, SaveAsFilenameHandler(If(IsOmitted(InitialFilename), "", CStr(InitialFilename)), If(IsOmitted(FileFilter), "", CStr(FileFilter))))
            Return If(lAnswer, CObj(False))
        End Function

        ''' <summary>Evaluates formula text (with or without "=") on the active sheet: a reference gives its Range, an error its value.</summary>
        Public Function Evaluate(Name As Object) As Object
            Dim lText As String = CStr(Name)
            Try
                Return CFormula.Evaluate(ActiveWorksheet, If(lText.StartsWith("="), lText.Substring(1), lText), New List(Of Range), True)
            Catch ex As CFormulaError
                Return ErrValue(ex.Code)
            End Try
        End Function

        ''' <summary>Runs the macro module's public method of that name ("Book!Macro" too); throws when there is none.</summary>
        Public Function Run(Macro As Object, ParamArray Args() As Object) As Object
            Dim lName As String = CStr(Macro)
            ' Any workbook part before the last "!" is dropped, so "Other.xlsm!Macro" still runs
            ' Macro from the one MacroModule rather than from that workbook.
            If lName.Contains("!") Then lName = lName.Substring(lName.LastIndexOf("!"c) + 1)
            Dim lMethod As MethodInfo = FindMacro(lName)
            If lMethod Is Nothing Then Throw XlError("Cannot run the macro '" & CStr(Macro) & "'. The macro may not be available in this workbook.")
            Dim lArgs As List(Of Object) = Args.ToList()
            While lArgs.Count > 0 AndAlso IsOmitted(lArgs(lArgs.Count - 1))
                lArgs.RemoveAt(lArgs.Count - 1)
            End While
            Try
                Return InvokeMacro(lMethod, lArgs.ToArray())
            Catch ex As TargetInvocationException
                Throw ex.InnerException
            End Try
        End Function

        Friend Function FindMacro(aName As String) As MethodInfo
            If MacroModule Is Nothing Then Return Nothing
            Dim t As Type = If(TypeOf MacroModule Is Type, DirectCast(MacroModule, Type), MacroModule.GetType())
            Return t.GetMethods(BindingFlags.Public Or BindingFlags.Instance Or BindingFlags.Static).FirstOrDefault(Function(m) String.Equals(m.Name, aName, StringComparison.OrdinalIgnoreCase))
        End Function

        ''' <summary>Calls a macro with the given arguments; omitted ones take the parameter's default, extra ones go to a ParamArray.</summary>
        Friend Function InvokeMacro(aMethod As MethodInfo, aArgs As Object()) As Object
            Dim ps As ParameterInfo() = aMethod.GetParameters()
            Dim lCall(ps.Length - 1) As Object
            For i As Integer = 0 To ps.Length - 1
                If ps(i).IsDefined(GetType(ParamArrayAttribute), False) Then
                    Dim lRest As Object() = aArgs.Skip(i).Select(Function(a) If(TypeOf a Is Missing, Nothing, a)).ToArray()
                    Dim lArr As Array = Array.CreateInstance(ps(i).ParameterType.GetElementType(), lRest.Length)
                    For j As Integer = 0 To lRest.Length - 1
                        lArr.SetValue(lRest(j), j)
                    Next
                    lCall(i) = lArr
                ElseIf i < aArgs.Length AndAlso Not TypeOf aArgs(i) Is Missing Then
                    Dim a As Object = aArgs(i)
                    If TypeOf a Is Range AndAlso Not ps(i).ParameterType.IsInstanceOfType(a) Then a = DirectCast(a, Range).Value
                    lCall(i) = If(a Is Nothing OrElse ps(i).ParameterType.IsInstanceOfType(a), a, Convert.ChangeType(a, ps(i).ParameterType, Globalization.CultureInfo.InvariantCulture))
                ElseIf ps(i).IsOptional Then
                    lCall(i) = ps(i).DefaultValue
                Else
                    lCall(i) = If(ps(i).ParameterType.IsValueType, Activator.CreateInstance(ps(i).ParameterType), Nothing)
                End If
            Next
            Return aMethod.Invoke(If(aMethod.IsStatic, Nothing, MacroModule), lCall)
        End Function

        ''' <summary>Binds a key to a macro; without a macro the key gets its default back.</summary>
        Public Sub OnKey(Key As String, Optional Procedure As Object = Nothing)
            If IsOmitted(Procedure) Then m_OnKeys.Remove(Key) Else m_OnKeys(Key) = CStr(Procedure)
        End Sub

        ''' <summary>The macro bound to the key by OnKey, or Nothing.</summary>
        Public Function OnKeyMacro(key As String) As String
            Dim lMacro As String = Nothing
            Return If(m_OnKeys.TryGetValue(key, lMacro), lMacro, Nothing)
        End Function

        ''' <summary>Puts back the cells that the last write changed, and raises SheetChange for them.</summary>
        Public Sub Undo()
            Dim lUndo As List(Of Tuple(Of Worksheet, Long, CCell)) = m_Undo
            m_Undo = Nothing
            If lUndo Is Nothing OrElse lUndo.Count = 0 Then Return
            Dim ws As Worksheet = lUndo(0).Item1
            For Each u In lUndo
                If u.Item3 Is Nothing Then u.Item1.m_Cells.Remove(u.Item2) Else u.Item1.m_Cells(u.Item2) = u.Item3
                ws.m_Book.CellChanged(ws, CInt(u.Item2 \ MaxCols) + 1, CInt(u.Item2 Mod MaxCols) + 1)
            Next
            ws.m_Book.RaiseSheetChange(New Range(ws, lUndo.Select(Function(u) New CellRect(CInt(u.Item2 \ MaxCols) + 1, CInt(u.Item2 Mod MaxCols) + 1, CInt(u.Item2 \ MaxCols) + 1, CInt(u.Item2 Mod MaxCols) + 1)).ToList()))
        End Sub

        Friend Sub ActivateWorkbook(aBook As Workbook, Optional aRaiseAgain As Boolean = False)
            If m_ActiveWorkbook Is aBook AndAlso Not aRaiseAgain Then Return
            Dim lOld As Workbook = If(m_ActiveWorkbook Is aBook, Nothing, m_ActiveWorkbook)
            m_ActiveWorkbook = aBook
            If Not EnableEvents Then Return
            If lOld IsNot Nothing Then
                lOld.RaiseWorkbookEvent(False, False)
                RaiseEvent WorkbookDeactivate(lOld)
            End If
            aBook.RaiseWorkbookEvent(False, True)
            RaiseEvent WorkbookActivate(aBook)
        End Sub

        Friend Sub RemoveWorkbook(aBook As Workbook)
            m_Workbooks.m_List.Remove(aBook)
            If m_ActiveWorkbook Is aBook Then
                m_ActiveWorkbook = Nothing
                If m_Workbooks.m_List.Count > 0 Then ActivateWorkbook(m_Workbooks.m_List.Last())
            End If
        End Sub

        Friend Sub OnWorkbookOpen(wb As Workbook)
            RaiseEvent WorkbookOpen(wb)
        End Sub
        Friend Sub OnWorkbookBeforeSave(wb As Workbook, aSaveAsUI As Boolean, ByRef aCancel As Boolean)
            RaiseEvent WorkbookBeforeSave(wb, aSaveAsUI, aCancel)
        End Sub
        Friend Sub OnWorkbookAfterSave(wb As Workbook, aSuccess As Boolean)
            RaiseEvent WorkbookAfterSave(wb, aSuccess)
        End Sub
        Friend Sub OnWorkbookBeforeClose(wb As Workbook, ByRef aCancel As Boolean)
            RaiseEvent WorkbookBeforeClose(wb, aCancel)
        End Sub
        Friend Sub OnWorkbookNewSheet(wb As Workbook, aSheet As Object)
            RaiseEvent WorkbookNewSheet(wb, aSheet)
        End Sub
        Friend Sub OnSheetActivate(aSheet As Object)
            RaiseEvent SheetActivate(aSheet)
        End Sub
        Friend Sub OnSheetChange(aSheet As Object, aTarget As Range)
            RaiseEvent SheetChange(aSheet, aTarget)
        End Sub
        Friend Sub OnSheetSelectionChange(aSheet As Object, aTarget As Range)
            RaiseEvent SheetSelectionChange(aSheet, aTarget)
        End Sub
        Friend Sub OnSheetBeforeRightClick(aSheet As Object, aTarget As Range, ByRef aCancel As Boolean)
            RaiseEvent SheetBeforeRightClick(aSheet, aTarget, aCancel)
        End Sub
    End Class
End Namespace
