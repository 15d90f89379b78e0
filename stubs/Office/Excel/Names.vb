' Stand-in for Excel's defined names (Microsoft.Office.Interop.Excel.Names / Name): workbook and sheet-local names
' that refer to ranges (kept as references, so RefersTo is canonical and follows sheet renames) or to formulas.
Namespace Microsoft.Office.Interop.Excel
    Public Class Names
        Implements IEnumerable
        Private ReadOnly m_Book As Workbook
        Friend ReadOnly m_List As New List(Of Name)

        Friend Sub New(aBook As Workbook)
            m_Book = aBook
        End Sub

        ''' <summary>Adds the name, or redefines an existing one in place; "Sheet!X" makes a sheet-local name.</summary>
        Public Function Add(Optional Name As Object = Nothing, Optional RefersTo As Object = Nothing, Optional Visible As Object = Nothing, Optional MacroType As Object = Nothing, Optional ShortcutKey As Object = Nothing, Optional Category As Object = Nothing, Optional NameLocal As Object = Nothing, Optional RefersToLocal As Object = Nothing, Optional CategoryLocal As Object = Nothing, Optional RefersToR1C1 As Object = Nothing, Optional RefersToR1C1Local As Object = Nothing) As Name
            Dim lSheetName As String = Nothing
            Dim lLocal As String = SplitSheet(CStr(Name), lSheetName)
            Dim lSheet As Worksheet = Nothing
            If lSheetName IsNot Nothing Then
                lSheet = TryCast(m_Book.FindSheet(lSheetName), Worksheet)
                If lSheet Is Nothing Then Throw XlError("The name that you entered is not valid.")
            End If
            ' Names shaped like cell references, such as A1 or XFD1, pass this pattern and are
            ' accepted here, whereas Excel refuses them as names.
            If lLocal = "" OrElse Not Text.RegularExpressions.Regex.IsMatch(lLocal, "^[A-Za-z_\\][A-Za-z0-9_.\\]*$") Then Throw XlError("The name that you entered is not valid.")
            Dim n As Name = m_List.FirstOrDefault(Function(x) x.m_Sheet Is lSheet AndAlso String.Equals(x.m_LocalName, lLocal, StringComparison.OrdinalIgnoreCase))
            If n Is Nothing Then
                n = New Name(m_Book, lSheet, lLocal)
                m_List.Add(n)
            End If
            n.RefersTo = If(IsOmitted(RefersTo), RefersToR1C1, RefersTo)
            If Not IsOmitted(Visible) Then n.Visible = CBool(Visible)
            Return n
        End Function

        ''' <summary>The name with this text ("X" or "Sheet!X") or 1-based index; throws when there is none.</summary>
        Public Function Item(Optional Index As Object = Nothing, Optional IndexLocal As Object = Nothing, Optional RefersTo As Object = Nothing) As Name
            If IsOmitted(Index) Then Index = IndexLocal
            If TypeOf Index Is String Then
                Dim lSheetName As String = Nothing
                Dim lLocal As String = SplitSheet(CStr(Index), lSheetName)
                Dim n As Name = m_List.FirstOrDefault(Function(x) String.Equals(x.m_LocalName, lLocal, StringComparison.OrdinalIgnoreCase) AndAlso
                    If(lSheetName Is Nothing, x.m_Sheet Is Nothing, x.m_Sheet IsNot Nothing AndAlso String.Equals(x.m_Sheet.Name, lSheetName, StringComparison.OrdinalIgnoreCase)))
                If n IsNot Nothing Then Return n
            ElseIf Not IsOmitted(Index) AndAlso CInt(Index) >= 1 AndAlso CInt(Index) <= m_List.Count Then
                ' Index order here is the order in which names were first added, while Excel
                ' orders its Names collection alphabetically.
                Return m_List(CInt(Index) - 1)
            End If
            Throw XlError("Unable to get the Item property of the Names class")
        End Function

        Default Public ReadOnly Property _Default(Index As Object) As Name
            Get
                Return Item(Index)
            End Get
        End Property

        Public ReadOnly Property Count As Integer
            Get
                Return m_List.Count
            End Get
        End Property

        ''' <summary>The name as a formula sees it on a sheet: that sheet's local name first, then the workbook's.</summary>
        Friend Function Find(aName As String, aSheet As Worksheet) As Name
            Return If(m_List.FirstOrDefault(Function(x) x.m_Sheet Is aSheet AndAlso String.Equals(x.m_LocalName, aName, StringComparison.OrdinalIgnoreCase)),
                m_List.FirstOrDefault(Function(x) x.m_Sheet Is Nothing AndAlso String.Equals(x.m_LocalName, aName, StringComparison.OrdinalIgnoreCase)))
        End Function

        Public Function GetEnumerator() As IEnumerator Implements IEnumerable.GetEnumerator
            Return m_List.ToList().GetEnumerator()
        End Function
    End Class

    Public Class Name
        Private ReadOnly m_Book As Workbook
        Friend ReadOnly m_Sheet As Worksheet
        Friend ReadOnly m_LocalName As String
        Private m_Target As Range
        Private m_Formula As String

        Friend Sub New(aBook As Workbook, aSheet As Worksheet, aLocalName As String)
            m_Book = aBook : m_Sheet = aSheet : m_LocalName = aLocalName
        End Sub

        Public ReadOnly Property Name As String
            Get
                Return If(m_Sheet Is Nothing, m_LocalName, QuoteSheet(m_Sheet.Name) & "!" & m_LocalName)
            End Get
        End Property

        Public ReadOnly Property Parent As Object
            Get
                Return If(m_Sheet, CObj(m_Book))
            End Get
        End Property

        Public Property Visible As Boolean = True

        ''' <summary>"=Sheet!$A$1:$B$2" (areas comma-joined, "#REF!" once the sheet is gone) or the formula as given.</summary>
        Public Property RefersTo As Object
            Get
                If m_Target Is Nothing Then Return m_Formula
                Dim lSheet As String = If(m_Target.m_Sheet.m_Deleted, "#REF", QuoteSheet(m_Target.m_Sheet.Name))
                Return "=" & String.Join(",", m_Target.m_Areas.Select(Function(a) lSheet & "!" & RectAddress(a, True, True)))
            End Get
            Set(value As Object)
                Dim lText As String = CStr(value)
                If Not lText.StartsWith("=") Then lText = "=" & lText
                m_Target = m_Book.Application.TryParseRange(m_Book, If(m_Sheet, TryCast(m_Book.ActiveSheetObject, Worksheet)), lText.Substring(1))
                ' A name given a formula keeps that text verbatim, so sheet renames and deletions
                ' do not reach it here, while Excel rewrites such formulas too.
                m_Formula = If(m_Target Is Nothing, lText, Nothing)
            End Set
        End Property

        Friend ReadOnly Property Target As Range
            Get
                Return If(m_Target Is Nothing OrElse m_Target.m_Sheet.m_Deleted, Nothing, m_Target)
            End Get
        End Property

        Friend ReadOnly Property IsRefError As Boolean
            Get
                Return m_Target IsNot Nothing AndAlso m_Target.m_Sheet.m_Deleted OrElse m_Formula IsNot Nothing AndAlso m_Formula.Contains("#REF!")
            End Get
        End Property

        Friend ReadOnly Property Formula As String
            Get
                Return CStr(RefersTo)
            End Get
        End Property

        Public ReadOnly Property RefersToRange As Range
            Get
                If Target Is Nothing Then Throw XlError("Application-defined or object-defined error.")
                Return Target
            End Get
        End Property

        Public Sub Delete()
            m_Book.m_Names.m_List.Remove(Me)
        End Sub
    End Class
End Namespace
