' Converts between the fields of an SAPCell worksheet formula and its text, and reads those fields
' from worksheet cells. BuildFormula writes either a plain cell value or a fourteen-argument
' =SAPCell(...) call. ParseFormula and IsValidFormula recognise the same call through two
' patterns: one where the second argument is a quoted value, one where it is an unquoted cell
' reference. ResolveValue parses a cell's formula, copies the fields into a CVector and recurses
' into referenced cells until a value is found. MergeSAPCellInformation parses an old formula,
' swaps in a new value or reference and rebuilds it.
Imports System.Text.RegularExpressions
Imports System.Windows.Forms
Imports SAPConsBase
Imports SAPConsBase.Configuration
Imports SAPConsBase.Logging

Friend Class CSapCellFormula
    Inherits CSapFormula
    Implements ICloneable

#Region " Constants "

#End Region

#Region " Members "

    ''' <summary>
    ''' Matches the form whose second argument is a quoted value without double quotes. Anchored at
    ''' both ends and case-insensitive, so "=sapcell(" also matches. Group order follows the text
    ''' BuildFormula writes, and the charNodeId group feeds NodeCharId.
    ''' </summary>
    Private Shared ReadOnly m_sapCellValue As Regex = New Regex("^=SAPCell\(""(?<charid>[/\w]*)"",""(?<value>[^""]*)"",(?<hierLevel>\d+),""(?<hierId>[^""]*)"",""(?<parentId>[^""]*)"",""(?<charNodeId>[/\w]*)"",""(?<compoundChar>[/\w ]*[@[/\w ]*]*)"",(?<objectId>[/\d]+),(?<lazyCompound>-?[\d]+),""(?<compCharId>[/\w]*[@[/\w]*]*)"",(?<indent>[\d]+),(?<isSet>True|False),(?<isNode>True|False),(?<isText>\d+)\)$", RegexOptions.Compiled Or RegexOptions.IgnoreCase Or RegexOptions.CultureInvariant)
    ''' <summary>
    ''' Matches the form whose second argument is unquoted, such as B5. The greedy (.*) would also
    ''' accept a quoted value, so callers try m_sapCellValue first.
    ''' </summary>
    Private Shared ReadOnly m_sapCellReference As Regex = New Regex("^=SAPCell\(""(?<charid>[/\w]*)"",(?<reference>(.*)),(?<hierLevel>\d+),""(?<hierId>[^""]*)"",""(?<parentId>[^""]*)"",""(?<charNodeId>[/\w]*)"",""(?<compoundChar>[/\w ]*[@[/\w ]*]*)"",(?<objectId>[/\d]+),(?<lazyCompound>-?[\d]+),""(?<compCharId>[/\w]*[@[/\w]*]*)"",(?<indent>[\d]+),(?<isSet>True|False),(?<isNode>True|False),(?<isText>\d+)\)$", RegexOptions.Compiled Or RegexOptions.IgnoreCase Or RegexOptions.CultureInvariant)
    Private Shared ReadOnly m_Log As ILog = CLogManager.GetLogger(GetType(CSapCellFormula))

    Public CharId As String = String.Empty
    Public ValueId As String = String.Empty
    Public Reference As String = String.Empty
    Public HierLevel As Integer = 0
    Public HierId As String = String.Empty
    Public ParentCharId As String = String.Empty
    Public Indent As Integer = 0
    Public IsSet As Boolean = False
    Public IsNode As Boolean = False
    Public TextType As TextType = 0
    Public NodeCharId As String = String.Empty
    Public CompoundChar As String = String.Empty
    Public ObjectId As Integer = 0
    ''' <summary>
    ''' Used as bit flags: BuildFormula sets Standard with Or, and ResolveValue tests Standard and
    ''' CompoundOnly with And.
    ''' </summary>
    Public LazyCompound As LazyCompoundType = LazyCompoundType.Formatted
    Public CompCharId As String = String.Empty

#End Region

#Region " Public Methods "


    Public Overrides Function BuildFormula() As String
        ' A hierarchy always forces the Standard bit, and this changes the instance itself, not
        ' just the text. ResolveValue keeps CompoundChar only when that bit is set.
        If Not String.IsNullOrEmpty(Me.HierId) Then
            Me.LazyCompound = Me.LazyCompound Or LazyCompoundType.Standard
        End If
        Dim retval As String

        If String.IsNullOrEmpty(Me.Reference) Then
            ' A bare value is written only when nothing else must survive. That means no leading
            ' "@", no hierarchy, not a set, no text type, no compound characteristic and ObjectId
            ' 0. In that case CharId, Indent and the other fields are not kept in the cell.
            If Not String.IsNullOrEmpty(Me.ValueId) AndAlso Not Me.ValueId.StartsWith("@", StringComparison.InvariantCulture) AndAlso String.IsNullOrEmpty(Me.HierId) AndAlso Not Me.IsSet AndAlso Me.TextType = SAPConsBase.TextType.None AndAlso String.IsNullOrEmpty(Me.CompoundChar) AndAlso Me.ObjectId = 0 Then
                Dim wInteger As Integer
                ' An apostrophe makes Excel keep the text as typed. For example, "007" parses as
                ' an integer and becomes "'007", and " A" becomes "' A". "0A" fails TryParse and
                ' stays unchanged.
                If (Not String.IsNullOrEmpty(ValueId) AndAlso ValueId.StartsWith(" ", StringComparison.InvariantCulture)) OrElse (ValueId.StartsWith("0", StringComparison.InvariantCulture) AndAlso Integer.TryParse(ValueId, wInteger)) Then
                    retval = String.Concat("'", ValueId)
                Else
                    retval = ValueId
                End If
            Else
                ' Arguments are written in the order m_sapCellValue expects, so ParseFormula can
                ' read them back. Boolean.ToString gives "True"/"False", which the pattern
                ' accepts, and the enums are written as integers.
                retval = String.Concat("=SAPCell(""", CharId, """,""", ValueId, """,", HierLevel.ToString(Globalization.CultureInfo.InvariantCulture), ",""", HierId, """,""", ParentCharId, """,""", NodeCharId, """,""", CompoundChar, """,", ObjectId.ToString(Globalization.CultureInfo.InvariantCulture), ",", CInt(LazyCompound).ToString(Globalization.CultureInfo.InvariantCulture), ",""", CompCharId, """", ",", Indent.ToString(Globalization.CultureInfo.InvariantCulture), ",", IsSet.ToString(), ",", IsNode.ToString(), ",", CInt(TextType).ToString(Globalization.CultureInfo.InvariantCulture), ")")
            End If
        Else
            ' The reference is inserted unquoted so the text matches m_sapCellReference. For
            ' example, Reference "B5" with CharId "X" gives =SAPCell("X",B5,...).
            retval = String.Concat("=SAPCell(""", CharId, """,", Reference, ",", HierLevel.ToString(Globalization.CultureInfo.InvariantCulture), ",""", HierId, """,""", ParentCharId, """,""", NodeCharId, """,""", CompoundChar, """,", ObjectId.ToString(Globalization.CultureInfo.InvariantCulture), ",", CInt(LazyCompound).ToString(Globalization.CultureInfo.InvariantCulture), ",""", CompCharId, """", ",", Indent.ToString(Globalization.CultureInfo.InvariantCulture), ",", IsSet.ToString(), ",", IsNode.ToString(), ",", CInt(TextType).ToString(Globalization.CultureInfo.InvariantCulture), ")")
        End If

        Return retval
    End Function

    ''' <summary>Translates a formula of type '=SAPCell' into a CSapCellFormula object.
    ''' </summary>
    ''' <param name="aFormulaStr">Formula to translate</param>
    ''' <returns>A CSapCellFormula object</returns>
    Public Shared Shadows Function ParseFormula(ByVal aFormulaStr As String) As CSapCellFormula
        Dim sapCellFormula As New CSapCellFormula
        Try
            ' Empty input yields defaults rather than Nothing, but CharId becomes Nothing and
            ' LazyCompound becomes Aggrid. These differ from the field initializers and from
            ' Clear.
            If String.IsNullOrEmpty(aFormulaStr) Then
                sapCellFormula.CharId = Nothing
                sapCellFormula.ValueId = String.Empty
                sapCellFormula.Reference = String.Empty
                sapCellFormula.HierLevel = 0
                sapCellFormula.HierId = String.Empty
                sapCellFormula.ParentCharId = String.Empty
                sapCellFormula.Indent = 0
                sapCellFormula.IsSet = False
                sapCellFormula.IsNode = False
                sapCellFormula.TextType = 0
                sapCellFormula.NodeCharId = String.Empty
                sapCellFormula.CompoundChar = String.Empty
                sapCellFormula.ObjectId = 0
                sapCellFormula.LazyCompound = LazyCompoundType.Aggrid
                sapCellFormula.CompCharId = String.Empty
            Else
                ' The value pattern is tried first because a quoted value would also satisfy the
                ' reference pattern.
                Dim wMatch As Match = m_sapCellValue.Match(aFormulaStr)
                If wMatch.Success Then
                    sapCellFormula.ValueId = wMatch.Groups("value").Value
                    sapCellFormula.Reference = String.Empty
                Else
                    wMatch = m_sapCellReference.Match(aFormulaStr)
                    If wMatch.Success Then
                        sapCellFormula.Reference = wMatch.Groups("reference").Value
                        sapCellFormula.ValueId = String.Empty
                    Else
                        ' This exception is caught below, so text that matches neither pattern
                        ' makes the function return Nothing.
                        Throw New CSapWorkbookException("Wrong SapCell format.", MessageBoxIcon.Error)
                    End If
                End If
                sapCellFormula.CharId = wMatch.Groups("charid").Value
                ' The pattern guarantees digits only, but an over-long number raises
                ' OverflowException. Only CSapWorkbookException is caught here, so that exception
                ' reaches the caller.
                sapCellFormula.HierLevel = Integer.Parse(wMatch.Groups("hierLevel").Value)
                sapCellFormula.HierId = wMatch.Groups("hierId").Value
                sapCellFormula.ParentCharId = wMatch.Groups("parentId").Value
                sapCellFormula.Indent = Integer.Parse(wMatch.Groups("indent").Value)
                sapCellFormula.IsSet = Boolean.Parse(wMatch.Groups("isSet").Value)
                sapCellFormula.IsNode = Boolean.Parse(wMatch.Groups("isNode").Value)
                ' Enum.Parse accepts any numeric string, so values that are not defined members
                ' are stored as they are.
                sapCellFormula.TextType = CType([Enum].Parse(GetType(TextType), wMatch.Groups("isText").Value), TextType)
                sapCellFormula.NodeCharId = wMatch.Groups("charNodeId").Value
                sapCellFormula.CompoundChar = wMatch.Groups("compoundChar").Value
                sapCellFormula.ObjectId = Integer.Parse(wMatch.Groups("objectId").Value)
                ' The pattern allows a leading minus sign, so negative flag combinations parse
                ' too.
                sapCellFormula.LazyCompound = CType([Enum].Parse(GetType(LazyCompoundType), wMatch.Groups("lazyCompound").Value), LazyCompoundType)
                sapCellFormula.CompCharId = wMatch.Groups("compCharId").Value
            End If
        Catch aEx As CSapWorkbookException
            sapCellFormula = Nothing
        End Try

        Return sapCellFormula
    End Function

    ''' <summary>Resolves the value of a SAPcell.
    ''' </summary>
    ''' <param name="aCell">SAPcell from which the information have to be extracted.</param>
    ''' <param name="aVector">Where the information is stored.</param>
    Public Shared Sub ResolveValue(ByVal aCell As Microsoft.Office.Interop.Excel.Range, ByVal aVector As CVector)
        If aCell Is Nothing Then
            Throw New ArgumentNullException("aCell", "Parameter aCell is Nothing.")
        ElseIf aVector Is Nothing Then
            Throw New ArgumentNullException("aVector", "Parameter aVector is Nothing.")
        End If

        ' A Static local in a Shared method, so the options are loaded on the first empty cell and
        ' reused by every later call.
        Static wOptionsConfig As COptionsConfigSection = Nothing
        Dim formula As String
        Dim sapCellFormula As CSapCellFormula
        Try
            ' If the formula cannot be read, it is treated as empty, and the cell is handled as a
            ' plain value below.
            formula = CStr(aCell.Formula)

        Catch aEx As Exception
            formula = String.Empty
        End Try

        Try
            If IsValidFormula(formula) Then
                sapCellFormula = ParseFormula(formula)

                aVector.ValueId = sapCellFormula.ValueId
                aVector.IsSet = sapCellFormula.IsSet
                aVector.IsNode = sapCellFormula.IsNode
                aVector.HierId = sapCellFormula.HierId
                aVector.ParentCharId = sapCellFormula.ParentCharId
                aVector.NodeCharId = sapCellFormula.NodeCharId
                aVector.HierLevel = sapCellFormula.HierLevel

                aVector.CompoundChar = sapCellFormula.CompoundChar

                Dim wLazyComp As LazyCompoundType = sapCellFormula.LazyCompound

                ' Without the Standard bit, the compound characteristic is dropped even when the
                ' formula carries one.
                If (wLazyComp And LazyCompoundType.Standard) = 0 Then
                    aVector.CompoundChar = String.Empty
                End If

                ' With CompoundOnly, a node keeps its hierarchy but gets the "@UNPO@" node id. A
                ' non-node loses all hierarchy fields.
                If (wLazyComp And LazyCompoundType.CompoundOnly) <> 0 Then
                    If aVector.IsNode Then
                        aVector.NodeCharId = "@UNPO@"
                    Else
                        aVector.HierId = String.Empty
                        aVector.ParentCharId = String.Empty
                        aVector.NodeCharId = String.Empty
                        aVector.HierLevel = 0
                    End If
                End If

                ' The reference form carries no value, so the referenced range on the same sheet
                ' is resolved. The recursive call overwrites the vector fields set above.
                If String.IsNullOrEmpty(aVector.ValueId) Then
                    CSapCellFormula.ResolveValue(aCell.Worksheet.Range(sapCellFormula.Reference, Type.Missing), aVector)
                Else
                    ' A value without a hierarchy must not carry leftover node or level data.
                    If String.IsNullOrEmpty(aVector.HierId) Then
                        aVector.ParentCharId = String.Empty
                        aVector.NodeCharId = String.Empty
                        aVector.HierLevel = 0
                        aVector.IsNode = False
                    End If
                End If
            Else
                ' A missing value becomes "". After trimming, leading apostrophes are removed, so
                ' "'007" yields "007", the reverse of BuildFormula's prefix.
                aVector.ValueId = If(aCell.Value(Type.Missing), String.Empty).ToString().Trim()
                If Not String.IsNullOrEmpty(aVector.ValueId) Then
                    aVector.ValueId = aVector.ValueId.TrimStart("'"c)
                End If
                aVector.IsSet = False
                aVector.IsNode = False
                aVector.HierId = String.Empty
                aVector.ParentCharId = String.Empty
                aVector.NodeCharId = String.Empty
                aVector.HierLevel = 0
                aVector.CompoundChar = String.Empty

                ' An empty cell becomes "@@" unless the options allow empty cells for aggregation.
                If String.IsNullOrEmpty(aVector.ValueId) Then
                    If wOptionsConfig Is Nothing Then
                        wOptionsConfig = CSettings.LoadOptionsSettings()
                    End If

                    If Not wOptionsConfig.CanUseEmptyCellsForAggregation.Value Then
                        aVector.ValueId = "@@"
                    End If

                End If

            End If

            ' Follows chains of referenced ranges. Each pass takes the sheet and formula of the
            ' range the current formula points to. The loop stops when the formula no longer
            ' starts with "=" or is not a referenced range. curSheet ends as the sheet of the last
            ' range followed.
            Dim curSheet As Microsoft.Office.Interop.Excel.Worksheet = Nothing
            Dim referenced As Boolean = False
            While formula.StartsWith("=")
                If Not Globals.ThisWorkbook.IsRangeReferenced(formula) Then
                    Exit While
                End If
                curSheet = Globals.ThisWorkbook.GetAppRange(formula).Worksheet
                formula = Globals.ThisWorkbook.GetAppRangeFormula(formula)
                referenced = True
            End While
            ' The And operator evaluates both sides, so IsValidFormula runs even when no reference
            ' was followed.
            If referenced And IsValidFormula(formula) Then
                sapCellFormula = ParseFormula(formula)
                ' A referenced reference-form formula has an empty value, so any ValueId found in
                ' the first phase is kept.
                If Not String.IsNullOrEmpty(sapCellFormula.ValueId) Then
                    aVector.ValueId = sapCellFormula.ValueId
                End If
                aVector.IsSet = sapCellFormula.IsSet
                aVector.IsNode = sapCellFormula.IsNode
                aVector.HierId = sapCellFormula.HierId
                aVector.ParentCharId = sapCellFormula.ParentCharId
                aVector.NodeCharId = sapCellFormula.NodeCharId
                aVector.HierLevel = sapCellFormula.HierLevel

                aVector.CompoundChar = sapCellFormula.CompoundChar
                ' Unlike the first phase, CompoundOnly is not applied here; only the Standard bit
                ' is checked.
                If (sapCellFormula.LazyCompound And LazyCompoundType.Standard) = 0 Then
                    aVector.CompoundChar = String.Empty
                End If

                If String.IsNullOrEmpty(aVector.ValueId) Then
                    ' A reference is resolved on the sheet of the last range followed, or on
                    ' aCell's sheet when none was.
                    If curSheet Is Nothing Then
                        CSapCellFormula.ResolveValue(aCell.Worksheet.Range(sapCellFormula.Reference, Type.Missing), aVector)
                    Else
                        CSapCellFormula.ResolveValue(curSheet.Range(sapCellFormula.Reference, Type.Missing), aVector)
                    End If
                End If

                If Not String.IsNullOrEmpty(aVector.ValueId) Then
                    If String.IsNullOrEmpty(aVector.HierId) Then
                        aVector.ParentCharId = String.Empty
                        aVector.NodeCharId = String.Empty
                        aVector.HierLevel = 0
                        aVector.IsNode = False
                    End If
                End If
            End If
        Catch
            ' Just catch to avoid Problems with deleted sheets.
        End Try
    End Sub


    ''' <summary>Checks whether a value is a valid SAPCell formula.
    ''' </summary>
    ''' <param name="aFormulaStr">SAPCellFormula value to check</param>
    ''' <returns>True if the formula is a valid one, false otherwise.</returns>
    Public Shared Shadows Function IsValidFormula(ByVal aFormulaStr As String) As Boolean
        ' An empty formula is never an SAPCell, and either pattern makes it valid.
        If String.IsNullOrEmpty(aFormulaStr) Then
            Return False
        ElseIf m_sapCellValue.IsMatch(aFormulaStr) Then
            Return True
        ElseIf m_sapCellReference.IsMatch(aFormulaStr) Then
            Return True
        Else
            Return False
        End If
    End Function


    ''' <summary>Returns a SAPCell formula.
    ''' </summary>
    ''' <param name="aOldFormula">The current formula that shall be modified.</param>
    ''' <param name="aValue">The value, in case. It's NULL (Nothing) it's not updated.</param>
    ''' <param name="aReference">The reference - as CELL or SAPCell - if diffrent from Nothing, become the new formula.</param>
    ''' <returns>A new SAP formula.</returns>
    Public Shared Function MergeSAPCellInformation(ByVal aOldFormula As String, Optional ByVal aValue As String = Nothing, Optional ByVal aReference As String = Nothing) As String
        ' A complete SAPCell formula passed as the reference replaces the old formula entirely.
        If Not String.IsNullOrEmpty(aReference) AndAlso CSapCellFormula.IsValidFormula(aReference) Then
            Return aReference
            ' If the internal value is the key, then the internal value is used.
        ElseIf Not String.IsNullOrEmpty(aValue) Then
            ' The old formula is parsed so its metadata survives while the value changes.
            ' BuildFormula may still produce a bare value when no metadata is left.
            Dim wRet As CSapCellFormula = CSapCellFormula.ParseFormula(aOldFormula)
            wRet.ValueId = aValue
            wRet.Reference = String.Empty
            Return wRet.BuildFormula
        ElseIf Not String.IsNullOrEmpty(aReference) Then
            ' A plain reference such as "B5" keeps the old metadata and yields
            ' =SAPCell("X",B5,...).
            Dim wRet As CSapCellFormula = CSapCellFormula.ParseFormula(aOldFormula)
            wRet.ValueId = String.Empty
            wRet.Reference = aReference
            Return wRet.BuildFormula
        Else
            ' With neither a value nor a reference, the old formula comes back unchanged.
            Return aOldFormula
        End If
    End Function

    ''' <summary>
    ''' Copies every field one by one. All fields are strings or value types, so changing the copy's
    ''' fields leaves this instance as it was.
    ''' </summary>
    Public Function Clone() As Object Implements ICloneable.Clone
        Dim retval As New CSapCellFormula
        retval.CharId = Me.CharId
        retval.ValueId = Me.ValueId
        retval.Reference = Me.Reference
        retval.HierLevel = Me.HierLevel
        retval.HierId = Me.HierId
        retval.ParentCharId = Me.ParentCharId
        retval.Indent = Me.Indent
        retval.IsSet = Me.IsSet
        retval.IsNode = Me.IsNode
        retval.TextType = Me.TextType
        retval.NodeCharId = Me.NodeCharId
        retval.CompoundChar = Me.CompoundChar
        retval.ObjectId = Me.ObjectId
        retval.LazyCompound = Me.LazyCompound
        retval.CompCharId = Me.CompCharId

        Return retval
    End Function

    ''' <summary>
    ''' Restores the field-initializer defaults (empty CharId, LazyCompound Formatted), not the
    ''' defaults ParseFormula gives empty input.
    ''' </summary>
    Public Sub Clear()
        Me.CharId = String.Empty
        Me.ValueId = String.Empty
        Me.Reference = String.Empty
        Me.HierLevel = 0
        Me.HierId = String.Empty
        Me.ParentCharId = String.Empty
        Me.Indent = 0
        Me.IsSet = False
        Me.IsNode = False
        Me.TextType = 0
        Me.NodeCharId = String.Empty
        Me.CompoundChar = String.Empty
        Me.ObjectId = 0
        Me.LazyCompound = LazyCompoundType.Formatted
        Me.CompCharId = String.Empty
    End Sub

#End Region

#Region " Private Methods "

#End Region
End Class
