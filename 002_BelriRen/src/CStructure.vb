Imports SAPConsBase

''' <summary>
''' A structure (object): the values of a characteristic (hierarchies, sets, single values) that are
''' laid out on a sheet as SAPCell formulas carrying its ObjectId. CStructureXml is its saved form.
''' </summary>
Friend Class CStructure

    ''' <summary>
    ''' One value of a characteristic of the structure (CStructureCharValueXml is its saved form).
    ''' For a hierarchy node Value is the hierarchy id and SubValue the node.
    ''' </summary>
    Public Class CStructureCharValue
        ''' <summary>
        ''' Single value unless set otherwise; AddValue always sets it explicitly.
        ''' </summary>
        Public ObjectType As ObjectType = ObjectType.ChaObjectType
        ''' <summary>
        ''' The "@"-joined values of the compound characteristics; GetDependencies splits it and
        ''' also accepts the form with interleaved char ids.
        ''' </summary>
        Public CompoundCharVal As String
        Public Value As String
        ''' <summary>
        ''' When set on a hierarchy value, GetMembers returns only that node and its descendants,
        ''' and GetStructureDetails shows it as a node.
        ''' </summary>
        Public SubValue As String
    End Class

    ''' <summary>
    ''' A characteristic of the structure with its values (CStructureCharXml is its saved form).
    ''' </summary>
    Public Class CStructureChar
        Public CharId As String
        ''' <summary>
        ''' Values are kept in the order they were added; ModifyValue changes only the first one.
        ''' </summary>
        Public ReadOnly Values As New List(Of CStructureCharValue)
    End Class

#Region "Instance members"
    ''' <summary>
    ''' Identifies the structure's cells: GetCells selects each SAPCell formula whose ObjectId
    ''' equals this number.
    ''' </summary>
    Private ReadOnly m_ObjectId As Integer
    ''' <summary>
    ''' Used both to find the sheet and as the sheet key when the matrix header is looked up;
    ''' Nothing becomes an empty string.
    ''' </summary>
    Private ReadOnly m_SheetName As String
    ''' <summary>
    ''' Kept free of duplicates by AssignToMatrix; the first entry is used when ActiveMatrix is
    ''' empty.
    ''' </summary>
    Private ReadOnly m_AssignedMatrixes As New List(Of String)
    ''' <summary>
    ''' Order matters: GetCharId and Refresh use only the first characteristic.
    ''' </summary>
    Private ReadOnly m_Chars As New List(Of CStructureChar)
    ''' <summary>
    ''' Set by ModifyValue and ShowF4; cleared only by a Refresh that gets past its early exits.
    ''' </summary>
    Private m_HasValueChanged As Boolean
#End Region

    Public Sub New(ByVal aObjectId As Integer, ByVal aSheetName As String)
        m_ObjectId = aObjectId
        m_SheetName = If(aSheetName, String.Empty)
    End Sub

#Region "Properties"
    Public ReadOnly Property ObjectID As Integer
        Get
            Return m_ObjectId
        End Get
    End Property

    ''' <summary>
    ''' Code name of the sheet; empty for a structure imported from the server.
    ''' </summary>
    Public ReadOnly Property SheetName As String
        Get
            Return m_SheetName
        End Get
    End Property

    Public ReadOnly Property AssignedMatrixes As List(Of String)
        Get
            Return m_AssignedMatrixes
        End Get
    End Property

    Public ReadOnly Property StructureCharList As IEnumerable(Of CStructureChar)
        Get
            Return m_Chars
        End Get
    End Property

    Public ReadOnly Property HasValueChanged As Boolean
        Get
            Return m_HasValueChanged
        End Get
    End Property

    ''' <summary>
    ''' Set by ShSelect and ShReload; GetMatrixHeader prefers it over the first assigned matrix.
    ''' </summary>
    Public Property ActiveMatrix As String
    Public Property IsDynamic As Boolean
    Public Property HasColor As Boolean
    Public Property DeleteMode As ObjectDeleteType
#End Region

#Region "Values"
    Public Sub AssignToMatrix(ByVal aMatrixName As String)
        ' List.Contains compares names case-sensitively, so names that differ only in case are
        ' both kept.
        If Not m_AssignedMatrixes.Contains(aMatrixName) Then m_AssignedMatrixes.Add(aMatrixName)
    End Sub

    Private Function GetChar(ByVal aCharId As String, ByVal aCanCreate As Boolean) As CStructureChar
        ' The id is matched case-sensitively. With aCanCreate a missing characteristic is
        ' appended, so AddValue collects all values of one id under one entry.
        Dim lChar As CStructureChar = m_Chars.FirstOrDefault(Function(p) String.Compare(p.CharId, aCharId, StringComparison.InvariantCulture) = 0)
        If lChar Is Nothing AndAlso aCanCreate Then
            lChar = New CStructureChar With {.CharId = aCharId}
            m_Chars.Add(lChar)
        End If
        Return lChar
    End Function

    Public Sub AddValue(ByVal aCharId As String, ByVal aType As ObjectType, ByVal aCompound As String, ByVal aValue As String, ByVal aSubValue As String)
        ' Values of the same id accumulate in call order; an identical value added twice appears
        ' twice.
        GetChar(aCharId, True).Values.Add(New CStructureCharValue With {.ObjectType = aType, .CompoundCharVal = aCompound, .Value = aValue, .SubValue = aSubValue})
    End Sub

    ''' <summary>
    ''' A cell of the structure got a new value. 0: the characteristic is not in the structure;
    ''' 1: a single value, done; -1: a hierarchy or set changed, the cells need a refresh.
    ''' </summary>
    Public Function ModifyValue(ByVal aCharId As String, ByVal aValue As String, ByVal aSubValue As String, ByVal aCompound() As String) As Integer
        Dim lChar As CStructureChar = GetChar(aCharId, False)
        ' Returns 0 both for an unknown characteristic and for one without values.
        If lChar Is Nothing OrElse lChar.Values.Count = 0 Then Return 0
        Dim lValue As CStructureCharValue = lChar.Values(0)
        lValue.Value = aValue
        lValue.SubValue = aSubValue
        ' A Nothing array keeps the previous compound value; {"A","B"} is stored as "A@B".
        If aCompound IsNot Nothing Then lValue.CompoundCharVal = String.Join("@", aCompound)
        m_HasValueChanged = True
        ' A single value gives 1. Every hierarchy, node or set type gives -1, because its members
        ' on the sheet depend on the new value.
        Return If(lValue.ObjectType = ObjectType.ChaObjectType, 1, -1)
    End Function

    ''' <summary>
    ''' Lets the user pick another hierarchy or set (a single value for other types) for aValue.
    ''' </summary>
    Public Sub ShowF4(ByVal aAspectId As String, ByVal aCharId As String, ByVal aValue As CStructureCharValue)
        ' The dependencies come from the first key cell's formula, so the server lists are
        ' filtered by the current values of the compound characteristics.
        Dim lDeps As List(Of CCharIdValueId) = GetDependencies(aValue, GetKeyFormula())
        Dim lList As List(Of CValue)
        ' Node counts as a hierarchy type, so for a node the list offers whole hierarchies.
        If IsHierarchy(aValue.ObjectType) Then
            lList = Globals.ThisWorkbook.SAPConnection.CharHierarchyList(aAspectId, aCharId, lDeps).ToList()
        ElseIf aValue.ObjectType = ObjectType.ChaObjectType Then
            lList = Globals.ThisWorkbook.SAPConnection.CharValueList(aAspectId, aCharId, lDeps, TextType.Medium).ToList()
        Else
            lList = Globals.ThisWorkbook.SAPConnection.CharSetList(aAspectId, aCharId, lDeps).ToList()
        End If
        Using lSelector As New frmValueSelector
            lSelector.CanSelectMultipleRows = False
            ' The current value is preselected. If it is not in the list, FindIndex gives -1,
            ' which is clamped to 0, the first row.
            lSelector.SetData(aCharId, lList, New Integer() {Math.Max(0, lList.FindIndex(Function(p) p.ValueId = aValue.Value))})
            If lSelector.ShowDialog() = DialogResult.OK AndAlso lSelector.SelectedRowIndexes.Any() Then
                Dim lNew As String = lList(lSelector.SelectedRowIndexes.First()).ValueId
                ' Picking the same value changes nothing. A new value drops the node: SubValue is
                ' emptied and a Node becomes a whole Hierarchy.
                If lNew <> aValue.Value Then
                    aValue.Value = lNew
                    aValue.SubValue = String.Empty
                    If aValue.ObjectType = ObjectType.Node Then aValue.ObjectType = ObjectType.Hierarchy
                    m_HasValueChanged = True
                End If
            End If
        End Using
    End Sub

    Public Function GetCharId() As String
        ' The first characteristic stands for the whole structure; empty when there is none.
        Return If(m_Chars.Count = 0, String.Empty, m_Chars(0).CharId)
    End Function

    Public Function GetObjTitle() As String
        Dim lCharId As String = GetCharId()
        Dim lText As String = Globals.ThisWorkbook.LocalCache.GetText(String.Empty, lCharId, TextType.Char, String.Empty)
        ' Example: cached text "Account" and ObjectId 12 give "Account (12)"; without cached text
        ' the char id takes its place.
        Return String.Concat(If(String.IsNullOrEmpty(lText), lCharId, lText), " (", m_ObjectId.ToString(Globalization.CultureInfo.InvariantCulture), ")")
    End Function

    Public Function GetStructureDetails() As IEnumerable(Of CStructureDetail)
        Dim lDetails As New List(Of CStructureDetail)
        For Each lChar As CStructureChar In m_Chars
            For Each lValue As CStructureCharValue In lChar.Values
                Dim lDetail As New CStructureDetail(Me, lChar.CharId, lValue)
                ' The shown id is SubValue for a node or for a hierarchy with a subvalue,
                ' otherwise Value.
                Dim lShown As String = If(lValue.ObjectType = ObjectType.Node OrElse (IsHierarchy(lValue.ObjectType) AndAlso Not String.IsNullOrEmpty(lValue.SubValue)), lValue.SubValue, lValue.Value)
                ' Hierarchy types get HIE when the whole hierarchy is shown and NOD when a node
                ' is; a single value gets VAL, and every other type gets SET.
                lDetail.TypeName = R3Text(If(IsHierarchy(lValue.ObjectType), If(lShown = lValue.Value, "HIE", "NOD"), If(lValue.ObjectType = ObjectType.ChaObjectType, "VAL", "SET")))
                ' Example: node "N1" in hierarchy "H" gives "N1 (H)"; a whole hierarchy or a plain
                ' value shows just Value.
                lDetail.ValueId = If(lShown = lValue.Value, lValue.Value, String.Concat(lValue.SubValue, " (", lValue.Value, ")"))
                lDetail.Value = lDetail.ValueId
                ' The text is looked up under the shown id, so a node gets the node's description
                ' and not the hierarchy's.
                lDetail.Description = Globals.ThisWorkbook.LocalCache.GetText(lChar.CharId, lShown, TextType.Medium, If(lValue.CompoundCharVal, String.Empty))
                lDetails.Add(lDetail)
            Next
        Next
        Return lDetails
    End Function
#End Region

#Region "Sheet"
    Private Shared Function IsHierarchy(ByVal aType As ObjectType) As Boolean
        ' Node is included, so every hierarchy-based branch of this class treats a single node the
        ' same way.
        Return aType = ObjectType.Hierarchy OrElse aType = ObjectType.Hierarchies OrElse aType = ObjectType.otHierarchy OrElse aType = ObjectType.Node
    End Function

    ''' <summary>
    ''' The SAPCell formula of the structure's first key cell (one without a text reference), or Nothing.
    ''' </summary>
    Private Function GetKeyFormula() As CSapCellFormula
        ' Text cells carry a Reference to their key cell, so the first formula with an empty
        ' Reference is a key cell. FirstOrDefault stops at that match and gives Nothing when there
        ' is none.
        Return GetCells().Select(Function(c) CSapCellFormula.ParseFormula(CStr(c.Formula))).FirstOrDefault(Function(f) String.IsNullOrEmpty(f.Reference))
    End Function

    ''' <summary>
    ''' The compound values ("@"-joined, in the order of the key formula's dependencies aKey.CompCharId).
    ''' </summary>
    Private Shared Function GetDependencies(ByVal aValue As CStructureCharValue, ByVal aKey As CSapCellFormula) As List(Of CCharIdValueId)
        Dim lDeps As New List(Of CCharIdValueId)
        ' Without compound characteristics on the key formula there are no dependencies, and the
        ' server lists stay unfiltered.
        If aKey Is Nothing OrElse String.IsNullOrEmpty(aKey.CompCharId) Then Return lDeps
        Dim lIds() As String = aKey.CompCharId.Split("@"c)
        ' The value's own compound string wins; otherwise the key formula's CompoundChar is used.
        Dim lValues() As String = If(aValue.CompoundCharVal, aKey.CompoundChar).Split("@"c)
        ' frmValue keeps them with their char ids ("A@1@B@2").
        If lValues.Length = 2 * lIds.Length AndAlso lValues(0) = lIds(0) Then lValues = lValues.Where(Function(v, i) i Mod 2 = 1).ToArray()
        ' Ids and values are paired by position, and surplus entries on either side are dropped.
        ' Example: ids "A@B" with values "A@1@B@2": 4 = 2 × 2 and the first entry is "A", so only
        ' "1" and "2" are kept, giving A=1 and B=2.
        For i As Integer = 0 To Math.Min(lIds.Length, lValues.Length) - 1
            lDeps.Add(New CCharIdValueId With {.CharId = lIds(i), .ValueId = lValues(i)})
        Next
        Return lDeps
    End Function

    ''' <summary>
    ''' The cells of the sheet whose SAPCell formula carries this structure's ObjectId, row by row.
    ''' </summary>
    Private Function GetCells() As List(Of Excel.Range)
        Dim lCells As New List(Of Excel.Range)
        Dim lSheet As Excel.Worksheet = Globals.ThisWorkbook.GetSheetForCodeName(m_SheetName)
        ' A missing sheet gives an empty list, which makes Refresh, ShSelect, GetDirection and
        ' Delete do nothing.
        If lSheet Is Nothing Then Return lCells
        ' Every cell of the used range is parsed, so the cost grows with the used area and not
        ' with the size of the structure.
        For Each lCell As Excel.Range In lSheet.UsedRange.Cells
            Dim lFormula As String = CStr(lCell.Formula)
            If CSapCellFormula.IsValidFormula(lFormula) AndAlso CSapCellFormula.ParseFormula(lFormula).ObjectId = m_ObjectId Then
                lCells.Add(lCell)
            End If
        Next
        Return lCells
    End Function

    Private Function GetMatrixHeader() As CMatrixHeader
        ' ActiveMatrix first, else the first assigned matrix. The result is Nothing when there is
        ' no name or the header does not exist on this sheet.
        Dim lMatrix As String = If(String.IsNullOrEmpty(ActiveMatrix), m_AssignedMatrixes.FirstOrDefault(), ActiveMatrix)
        If String.IsNullOrEmpty(lMatrix) OrElse Not Globals.ThisWorkbook.MatrixHeaders.ExistMatrixHeader(m_SheetName, lMatrix) Then Return Nothing
        Return Globals.ThisWorkbook.MatrixHeaders.GetMatrixHeader(m_SheetName, lMatrix, True)
    End Function

    ''' <summary>
    ''' Horizontal when the structure's key cells run down a column (one matrix row each), Vertical when
    ''' they run along a row.
    ''' </summary>
    Public Function GetDirection() As DirectionType
        ' Only key cells count; text cells sit beside or below them and would distort the row and
        ' column counts.
        Return GetDirection(GetCells().Where(AddressOf IsKeyCell).ToList())
    End Function

    ''' <summary>
    ''' A key cell holds the value; a text cell refers to its key cell and does not count for the direction.
    ''' </summary>
    Private Shared Function IsKeyCell(ByVal aCell As Excel.Range) As Boolean
        Return String.IsNullOrEmpty(CSapCellFormula.ParseFormula(CStr(aCell.Formula)).Reference)
    End Function

    Private Shared Function GetDirection(ByVal aCells As List(Of Excel.Range)) As DirectionType
        ' With no key cells the direction is None.
        If aCells.Count = 0 Then Return DirectionType.None
        ' Distinct columns are compared with distinct rows. Keys at A5, A6, A7: 1 column and 3
        ' rows give Horizontal. Keys at B2, C2, D2 give Vertical. A single cell gives None, and
        ' equal counts with several cells, such as A1 and B2, give Vertical.
        If aCells.Select(Function(c) c.Column).Distinct().Count() < aCells.Select(Function(c) c.Row).Distinct().Count() Then
            Return DirectionType.Horizontal
        End If
        Return If(aCells.Count > 1, DirectionType.Vertical, DirectionType.None)
    End Function

    Public Function ShSelect(ByVal aMatrixHeader As CMatrixHeader) As Excel.Range
        ' Selecting also makes aMatrixHeader the active matrix of this structure.
        ActiveMatrix = aMatrixHeader.MatrixName
        Dim lResult As Excel.Range = Nothing
        For Each lCell As Excel.Range In GetCells()
            ' Key and text cells are joined into one range.
            lResult = Globals.ThisWorkbook.RangeUnion(lResult, lCell)
        Next
        Return lResult
    End Function

    ''' <summary>
    ''' The current members of each value (hierarchy nodes, set members or the value itself) as key
    ''' formulas, built on aTemplate.
    ''' </summary>
    Private Function GetMembers(ByVal aAspectId As String, ByVal aChar As CStructureChar, ByVal aTemplate As CSapCellFormula, Optional ByVal aTextType As TextType = TextType.None) As List(Of CSapCellFormula)
        Dim lMembers As New List(Of CSapCellFormula)
        Dim lKey As CSapCellFormula = GetKeyFormula()
        For Each lValue As CStructureCharValue In aChar.Values
            Dim lDeps As List(Of CCharIdValueId) = GetDependencies(lValue, lKey)
            If IsHierarchy(lValue.ObjectType) Then
                ' Stays -1 until the SubValue node is found; after that, lines are kept only while
                ' they are deeper than that node.
                Dim lLevel As Integer = -1
                For Each lLine As CHryValue In Globals.ThisWorkbook.SAPConnection.HierarchyValues(aAspectId, aChar.CharId, lValue.Value, lDeps, aTextType, False)
                    ' Texts are cached for every line received, including lines skipped below.
                    If aTextType <> TextType.None Then Globals.ThisWorkbook.LocalCache.AddText(If(String.IsNullOrEmpty(lLine.NodeCharId), aChar.CharId, lLine.NodeCharId), lLine.Value, aTemplate.CompoundChar, lLine.ValueDesc, aTextType)
                    If Not String.IsNullOrEmpty(lValue.SubValue) Then
                        ' Example: lines R(1), N1(2), L1(3), L2(3), N2(2) with SubValue N1. R is
                        ' skipped, N1 sets lLevel to 2 and is kept, L1 and L2 are deeper and kept,
                        ' and N2 at level 2 ends the loop. The result is N1, L1, L2.
                        If lLevel < 0 AndAlso lLine.Value = lValue.SubValue Then
                            lLevel = lLine.HierLevel
                        ElseIf lLevel < 0 OrElse lLine.HierLevel <= lLevel Then
                            If lLevel >= 0 Then Exit For
                            Continue For
                        End If
                    End If
                    ' Each member is a clone of the template, so the template's other settings
                    ' carry over and only the member fields change.
                    Dim lFormula As CSapCellFormula = DirectCast(aTemplate.Clone(), CSapCellFormula)
                    lFormula.ValueId = lLine.Value
                    lFormula.HierId = lValue.Value
                    lFormula.HierLevel = lLine.HierLevel
                    lFormula.ParentCharId = lLine.ParentCharId
                    lFormula.NodeCharId = lLine.NodeCharId
                    lFormula.IsNode = Not lLine.IsLeaf
                    ' Members are indented by hierarchy level only where the template already has
                    ' an indent or a level.
                    If aTemplate.Indent <> 0 OrElse aTemplate.HierLevel <> 0 Then lFormula.Indent = lLine.HierLevel
                    lMembers.Add(lFormula)
                Next
            ElseIf lValue.ObjectType = ObjectType.ChaObjectType Then
                ' A single value yields one member without a server call.
                Dim lFormula As CSapCellFormula = DirectCast(aTemplate.Clone(), CSapCellFormula)
                lFormula.ValueId = lValue.Value
                lMembers.Add(lFormula)
            Else
                ' Every other type is treated as a set and yields one member per set value.
                For Each lLine As CValue In Globals.ThisWorkbook.SAPConnection.SetValues(aAspectId, aChar.CharId, lValue.Value, lDeps, aTextType)
                    If aTextType <> TextType.None Then Globals.ThisWorkbook.LocalCache.AddText(aChar.CharId, lLine.ValueId, aTemplate.CompoundChar, lLine.Description, aTextType)
                    Dim lFormula As CSapCellFormula = DirectCast(aTemplate.Clone(), CSapCellFormula)
                    lFormula.ValueId = lLine.ValueId
                    lMembers.Add(lFormula)
                Next
            End If
        Next
        Return lMembers
    End Function

    ''' <summary>
    ''' Reads the members again and rewrites the structure's cells (and their text cells) from the
    ''' first one on; cells left over are cleared.
    ''' </summary>
    Public Sub Refresh()
        Dim lHeader As CMatrixHeader = GetMatrixHeader()
        Dim lCells As List(Of Excel.Range) = GetCells()
        ' Nothing is changed without a matrix header, cells, characteristics or a connection.
        If lHeader Is Nothing OrElse lCells.Count = 0 OrElse m_Chars.Count = 0 OrElse Not Globals.ThisWorkbook.IsConnected Then Exit Sub
        Dim lKeyCells As List(Of Excel.Range) = lCells.Where(AddressOf IsKeyCell).ToList()
        If lKeyCells.Count = 0 Then Exit Sub
        ' Anything but Vertical writes downward, including None for a single key cell.
        Dim lDown As Boolean = (GetDirection(lKeyCells) <> DirectionType.Vertical)
        ' The first key cell's formula is the template for all members, and the first text cell's
        ' formula is the template for their texts.
        Dim lTemplate As CSapCellFormula = CSapCellFormula.ParseFormula(CStr(lKeyCells(0).Formula))
        Dim lTextCell As Excel.Range = lCells.FirstOrDefault(Function(c) Not IsKeyCell(c))
        Dim lTextTemplate As CSapCellFormula = If(lTextCell Is Nothing, Nothing, CSapCellFormula.ParseFormula(CStr(lTextCell.Formula)))
        ' The text type comes from the text template when there is one, so GetMembers caches texts
        ' of the kind the text cells show.
        Dim lMembers As List(Of CSapCellFormula) = GetMembers(lHeader.AspectId, m_Chars(0), lTemplate, If(lTextTemplate Is Nothing, lTemplate.TextType, lTextTemplate.TextType))
        ' All old cells are cleared first, so cells beyond the new member count end up empty.
        For Each lCell As Excel.Range In lCells
            lCell.ClearContents()
        Next
        For i As Integer = 0 To lMembers.Count - 1
            ' Members are written from the first key cell on. Example: downward, the third member
            ' (i = 2) goes two rows below it.
            Dim lCell As Excel.Range = If(lDown, lKeyCells(0).Offset(i, 0), lKeyCells(0).Offset(0, i))
            lCell.Formula = lMembers(i).BuildFormula()
            If lTextTemplate IsNot Nothing Then
                ' The text formula refers to its key cell by relative address; it is placed right
                ' of the key when writing down and below it when writing across.
                lTextTemplate.Reference = CStr(lCell.Address(False, False))
                lTextTemplate.HierLevel = lMembers(i).HierLevel
                Dim lText As Excel.Range = If(lDown, lCell.Offset(0, 1), lCell.Offset(1, 0))
                lText.Formula = lTextTemplate.BuildFormula()
            End If
        Next
        ' The sheet now matches the values, so the pending change is cleared.
        m_HasValueChanged = False
    End Sub

    ''' <summary>
    ''' Before sorting: the members are read again for aMatrixHeader.
    ''' </summary>
    Public Sub ShReload(ByVal aMatrixHeader As CMatrixHeader)
        ActiveMatrix = aMatrixHeader.MatrixName
        Refresh()
    End Sub

    ''' <summary>
    ''' One sort line per characteristic: its members in the order they are listed.
    ''' </summary>
    Public Function GetObjectComponents(ByVal aAspectId As String) As IEnumerable(Of CSortDef)
        Dim lSortDefs As New List(Of CSortDef)
        For Each lChar As CStructureChar In m_Chars
            Dim lSortDef As New CSortDef(lChar.CharId)
            ' The template carries only CharId, and GetMembers is called with its default
            ' TextType.None, so no texts are cached.
            lSortDef.ValueIds.AddRange(GetMembers(aAspectId, lChar, New CSapCellFormula With {.CharId = lChar.CharId}).Select(Function(p) p.ValueId))
            lSortDefs.Add(lSortDef)
        Next
        Return lSortDefs
    End Function

    ''' <summary>
    ''' Removes the structure's cells from the sheet.
    ''' </summary>
    Public Sub Delete()
        For Each lCell As Excel.Range In GetCells()
            ' Only the sheet's contents are cleared; the structure keeps its values and matrices.
            lCell.ClearContents()
        Next
    End Sub
#End Region

#Region "Copy and persistence"
    ''' <summary>
    ''' Adds this structure's values, matrices and options to aTarget.
    ''' </summary>
    Public Sub CopyTo(ByVal aTarget As CStructure)
        For Each lChar As CStructureChar In m_Chars
            For Each lValue As CStructureCharValue In lChar.Values
                ' Values are appended through AddValue, so the target keeps its own values and
                ' identical ones can appear twice.
                aTarget.AddValue(lChar.CharId, lValue.ObjectType, lValue.CompoundCharVal, lValue.Value, lValue.SubValue)
            Next
        Next
        For Each lMatrix As String In m_AssignedMatrixes
            aTarget.AssignToMatrix(lMatrix)
        Next
        ' The flags are combined with Or, so the target never loses IsDynamic or HasColor, while
        ' DeleteMode is overwritten.
        aTarget.IsDynamic = aTarget.IsDynamic OrElse IsDynamic
        aTarget.HasColor = aTarget.HasColor OrElse HasColor
        aTarget.DeleteMode = DeleteMode
    End Sub

    Public Function Clone() As CStructure
        ' A round trip through the saved form gives the clone its own lists. ActiveMatrix is not
        ' part of that form, so it is copied separately.
        Dim lClone As CStructure = Parse(Write())
        lClone.ActiveMatrix = ActiveMatrix
        Return lClone
    End Function

    Public Function Write() As CStructureXml
        ' ActiveMatrix and HasValueChanged are not written.
        Dim lXml As New CStructureXml With {.ObjectId = m_ObjectId, .SheetName = m_SheetName, .IsDynamic = IsDynamic, .DeleteMode = DeleteMode, .HasColor = HasColor}
        lXml.AssignedMatrixNames.AddRange(m_AssignedMatrixes)
        For Each lChar As CStructureChar In m_Chars
            Dim lCharXml As New CStructureCharXml With {.CharId = lChar.CharId}
            lCharXml.Values.AddRange(lChar.Values.Select(Function(v) New CStructureCharValueXml With {.ObjectType = v.ObjectType, .CompoundCharVal = v.CompoundCharVal, .Value = v.Value, .SubValue = v.SubValue}))
            lXml.Chars.Add(lCharXml)
        Next
        Return lXml
    End Function

    Public Shared Function Parse(ByVal aXml As CStructureXml) As CStructure
        Dim lStructure As New CStructure(aXml.ObjectId, aXml.SheetName) With {.IsDynamic = aXml.IsDynamic, .DeleteMode = aXml.DeleteMode, .HasColor = aXml.HasColor}
        lStructure.m_AssignedMatrixes.AddRange(aXml.AssignedMatrixNames)
        ' Values are rebuilt through AddValue, so characteristics with the same id merge into one,
        ' and a characteristic without values is not restored.
        For Each lCharXml As CStructureCharXml In aXml.Chars
            For Each lValueXml As CStructureCharValueXml In lCharXml.Values
                lStructure.AddValue(lCharXml.CharId, lValueXml.ObjectType, lValueXml.CompoundCharVal, lValueXml.Value, lValueXml.SubValue)
            Next
        Next
        Return lStructure
    End Function
#End Region

End Class
