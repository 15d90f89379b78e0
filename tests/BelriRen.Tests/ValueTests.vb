Imports System.Windows.Forms
Imports Microsoft.Office.Tools.Ribbon
Imports Xunit
Imports Excel = Microsoft.Office.Interop.Excel

''' <summary>Values, sets, hierarchies, attributes, F4, structures and the cell formulas.</summary>
<Collection("Workbook")>
Public Class ValueTests

    ''' <summary>Logs on by macro and sets up matrix M1 of aspect CS on the active sheet as frmNewMatrix does.</summary>
    Private Shared Function StartWithMatrix(w As Workbench) As BelriRen.CMatrixHeader
        ' Logs on to DEV as DEMO and creates M1 for aspect CS, keyed by the sheet's code name.
        w.Session.RunMacro("Logon", "R/3", "DEV", "", "DEMO", "demo", "EN", "", "100")
        Dim lCode As String = BelriRen.WorksheetExtensions.GetCodeName(w.Sheet)
        Dim lHeader As BelriRen.CMatrixHeader = w.Workbook.MatrixHeaders.NewMatrix(lCode, "M1", "CS")
        ' Each preset is looked up with Single, so each of these ids must occur exactly once among
        ' the matrix's characteristics. COAREA 1000 is the compound value that the cost centre
        ' formulas use later.
        For Each lPreset As String() In {({"VERSION", "000"}), ({"COAREA", "1000"}), ({"KEYFIG", "AMOUNT"})}
            lHeader.Characteristics.Single(Function(c) c.CharId = lPreset(0)).Value = lPreset(1)
        Next
        lHeader.RecreateHeaderRange()
        ' Making M1 active and refreshing the ribbon fills the characteristic menus, whose buttons
        ' Click finds by their Tag.
        w.Workbook.ActiveMatrixes.SetActiveMatrixName(lCode, "M1")
        w.Workbook.UpdateRibbon()
        Return lHeader
    End Function

    ''' <summary>Clicks the dynamic menu button of a characteristic, then lets the non-modal dialogs run.</summary>
    Private Shared Sub Click(aMenu As RibbonMenu, aCharId As String)
        ' Picks the button whose Tag is the characteristic id; First throws if the menu has no
        ' such entry.
        aMenu.Items.OfType(Of RibbonButton)().First(Function(b) CStr(b.Tag) = aCharId).PerformClick()
        Wait()
    End Sub

    Private Shared Sub Wait()
        ' Thirty rounds of pumping, each with a 10 ms sleep, about 300 ms in all, give work posted
        ' by the non-modal dialogs time to run.
        For i As Integer = 1 To 30
            Workbench.Pump()
            Threading.Thread.Sleep(10)
        Next
    End Sub

    ''' <summary>Answers frmValue: selects the rows of these value ids, runs aSetup, presses OK.</summary>
    Friend Shared Sub Choose(w As Workbench, aValueIds As String(), Optional aSetup As Action(Of Form) = Nothing)
        ' ClearSelection drops any row the dialog preselected. Rows are then matched through their
        ' bound CValue, so the selection follows the value ids whatever the row order is.
        w.Answer("frmValue", Sub(f)
                                 Dim lGrid As DataGridView = Workbench.Find(Of DataGridView)(f, "gridData")
                                 lGrid.ClearSelection()
                                 For Each lRow As DataGridViewRow In lGrid.Rows
                                     lRow.Selected = aValueIds.Contains(CType(lRow.DataBoundItem, SAPConsBase.CValue).ValueId)
                                 Next
                                 ' aSetup runs after the selection, so it can tick options such as
                                 ' chkShowID or chkFormat before OK.
                                 If aSetup IsNot Nothing Then aSetup(f)
                                 Workbench.Press(f, "cmdOK")
                             End Sub)
    End Sub

    Private Shared Function Formula(w As Workbench, aCell As String) As String
        ' Range.Formula gives the formula text, or the constant for a cell without a formula;
        ' Shown reads the computed Value instead.
        Return CStr(w.Sheet.Range(aCell).Formula)
    End Function

    Private Shared Function Shown(w As Workbench, aCell As String) As String
        ' For an empty cell this gives Nothing, which callers turn into an empty string with If.
        Return CStr(w.Sheet.Range(aCell).Value)
    End Function

    ''' <summary>Writes cost centre cells from aCell down as frmValue does (CSapCellFormula) and names their range.</summary>
    Private Shared Sub WriteCostCentres(w As Workbench, aHeader As BelriRen.CMatrixHeader, aCell As String, ParamArray aValueIds As String())
        ' One formula object is reused, and only ValueId changes from row to row, so every cell
        ' carries the compound COAREA 1000.
        Dim lFormula As New BelriRen.CSapCellFormula With {.CharId = "COSTCENTER", .CompoundChar = "1000", .CompCharId = "COAREA"}
        For i As Integer = 0 To aValueIds.Length - 1
            lFormula.ValueId = aValueIds(i)
            w.Sheet.Range(aCell).Offset(i, 0).Formula = lFormula.BuildFormula()
        Next
        ' The address covers aCell down to the last row written and is qualified by the quoted
        ' sheet name; B5 with two ids, for example, gives 'Sheet1'!$B$5:$B$6. Callers queue no
        ' Characteristic range answer for this path.
        BelriRen.CSapRange.CreateRange("'" & w.Sheet.Name & "'!" & w.Sheet.Range(w.Sheet.Range(aCell), w.Sheet.Range(aCell).Offset(aValueIds.Length - 1, 0)).Address(), "COSTCENTER", aHeader, aSilence:=True)
    End Sub

    Private Shared Sub InsertSet(w As Workbench, aSetId As String, Optional aSetup As Action(Of Form) = Nothing)
        ' A set always goes to B5. The set id is chosen in frmValue, the range question is
        ' answered Yes, and then the Sets menu entry for COSTCENTER starts the action.
        w.Sheet.Range("B5").Select()
        Choose(w, {aSetId}, aSetup)
        w.Answer("Characteristic range", Sub(f) Workbench.Press(f, "Yes"))
        Click(w.Ribbon.mnuSets, "COSTCENTER")
    End Sub

#Region "Jobs"

    <Fact>
    Public Sub SingleValuesWriteKeyAndTextFormulasAndNameTheirRange()
        Using w As New Workbench()
            StartWithMatrix(w)
            ' The menu lists every characteristic of M1, including the three preset ones, in the
            ' matrix's order.
            Assert.Equal({"VERSION", "PERIOD", "COAREA", "COSTCENTER", "ACCOUNT", "KEYFIG"}, w.Ribbon.mnuSingleValues.Items.OfType(Of RibbonButton)().Select(Function(b) CStr(b.Tag)))
            w.Sheet.Range("B5").Select()
            Choose(w, {"4711", "4712"}, Sub(f) Workbench.Find(Of CheckBox)(f, "chkShowID").Checked = True)
            w.Answer("Characteristic range", Sub(f) Workbench.Press(f, "Yes"))
            Click(w.Ribbon.mnuSingleValues, "COSTCENTER")
            Assert.Empty(w.Unanswered)
            ' The key cell holds its id as a quoted literal, while the text cell beside it points
            ' back at its key cell, B6 for C6, and differs in the last argument.
            Assert.Equal("=SAPCell(""COSTCENTER"",""4711"",0,"""","""","""",""1000"",0,32,""COAREA"",0,False,False,0)", Formula(w, "B5"))
            Assert.Equal("=SAPCell(""COSTCENTER"",B6,0,"""","""","""",""1000"",0,32,""COAREA"",0,False,False,14)", Formula(w, "C6"))
            Assert.Equal({"4711", "Administration Europe", "4712", "IT services Europe"}, {Shown(w, "B5"), Shown(w, "C5"), Shown(w, "B6"), Shown(w, "C6")})
            ' The written keys are named SAPRange followed by the characteristic, the sheet and
            ' the matrix, and the name covers B5:B6 for the two ids.
            Assert.Equal("=Sheet1!$B$5:$B$6", CStr(w.Workbook.Names.Item("SAPRangeCOSTCENTER_Sheet1_M1").RefersTo))
        End Using
    End Sub

    <Fact>
    Public Sub ANonEmptyCellAsksBeforeItIsOverwritten()
        Using w As New Workbench()
            StartWithMatrix(w)
            w.Sheet.Range("B5").Value = "keep"
            w.Sheet.Range("B5").Select()
            ' The overwrite question is titled with the cell address. Answering No ends the action
            ' before frmValue opens, so the text stays.
            w.Answer("Cell: B5", Sub(f) Workbench.Press(f, "No"))
            Click(w.Ribbon.mnuSingleValues, "ACCOUNT")
            Assert.Empty(w.Unanswered)
            Assert.False(Application.OpenForms.OfType(Of Form)().Any(Function(f) f.Name = "frmValue"))
            Assert.Equal("keep", Formula(w, "B5"))
        End Using
    End Sub

    <Fact>
    Public Sub ASetWritesItsMembersAsAStructure()
        Using w As New Workbench()
            StartWithMatrix(w)
            InsertSet(w, "FRONT")
            Assert.Empty(w.Unanswered)
            ' Set FRONT writes its two members downward from B5 and leaves B7 empty.
            Assert.Equal({"IT services Europe", "Sales office Europe", ""}, {Shown(w, "B5"), Shown(w, "B6"), If(Shown(w, "B7"), "")})
            ' Parsing B6 gives member 4713 under compound 1000. Its nonzero ObjectId links the
            ' cell to a stored structure, which is also why the Structures button is enabled.
            Dim lCell As BelriRen.CSapCellFormula = BelriRen.CSapCellFormula.ParseFormula(Formula(w, "B6"))
            Assert.Equal({"4713", "1000"}, {lCell.ValueId, lCell.CompoundChar})
            Assert.NotEqual(0, lCell.ObjectId)
            Assert.True(w.Ribbon.btnStructures.Enabled)
        End Using
    End Sub

    <Fact>
    Public Sub AHierarchyWritesIndentedNodesAndGroupsTheRows()
        Using w As New Workbench()
            StartWithMatrix(w)
            w.Sheet.Range("B5").Select()
            ' With chkFormat each level is indented by two more spaces, and the outline level
            ' follows the depth; for example, '    Services' in B6 is at level 2. Row 10, after
            ' the last node, is at level 1.
            Choose(w, {"STD"}, Sub(f) Workbench.Find(Of CheckBox)(f, "chkFormat").Checked = True)
            w.Answer("Characteristic range", Sub(f) Workbench.Press(f, "Yes"))
            Click(w.Ribbon.mnuHierarchies, "COSTCENTER")
            Assert.Empty(w.Unanswered)
            Assert.Equal({"  All of Europe", "    Services", "      Administration Europe", "      IT services Europe", "    Sales office Europe"},
                         {"B5", "B6", "B7", "B8", "B9"}.Select(Function(c) Shown(w, c)))
            Assert.Equal({1, 2, 3, 3, 2, 1}, Enumerable.Range(5, 6).Select(Function(r) CInt(w.Sheet.Range("B" & r).EntireRow.OutlineLevel)))
            ' B6 parses back as the node SERVICES of hierarchy STD, with the node flag set.
            Dim lNode As BelriRen.CSapCellFormula = BelriRen.CSapCellFormula.ParseFormula(Formula(w, "B6"))
            Assert.Equal({"SERVICES", "STD"}, {lNode.ValueId, lNode.HierId})
            Assert.True(lNode.IsNode)
        End Using
    End Sub

    <Fact>
    Public Sub AttributesOfAKeyRangeBecomeSapCellAttributeFormulas()
        Using w As New Workbench()
            Dim lHeader As BelriRen.CMatrixHeader = StartWithMatrix(w)
            WriteCostCentres(w, lHeader, "B5", "4711", "4712")
            Dim lPrompt As String = Nothing
            ' The handler answers the range prompt. The default it is offered, d, is the selected
            ' cell $D$5, and the reply B5:B6 names the key cells that the attributes refer to.
            w.Session.Application.InputBoxHandler = Function(p, t, d)
                                                        lPrompt = d
                                                        Return "B5:B6"
                                                    End Function
            w.Sheet.Range("D5").Select()
            Choose(w, {"RESP"})
            Click(w.Ribbon.mnuAttributes, "COSTCENTER")
            Assert.Empty(w.Unanswered)
            Assert.Equal("$D$5", lPrompt)
            ' Each attribute row refers to its own key cell, D6 to B6, and carries the compound
            ' name and value COAREA and 1000.
            Assert.Equal("=SAPCellAttribute(""CS"",""COSTCENTER"",""RESP"",B6,1,""COAREA"",""1000"")", Formula(w, "D6"))
            Assert.Equal({"Miller", "Okafor"}, {Shown(w, "D5"), Shown(w, "D6")})
        End Using
    End Sub

    <Fact>
    Public Sub TheF4HotKeyOpensTheValueHelpOfTheCellAndReplacesItsValue()
        Using w As New Workbench()
            Dim lHeader As BelriRen.CMatrixHeader = StartWithMatrix(w)
            WriteCostCentres(w, lHeader, "B5", "4711", "4712")
            w.Sheet.Range("B6").Select()
            ' The value help opened by F4 preselects the row of the cell's current value, 4712 for
            ' B6. Row 2 is chosen instead, and only B6 is replaced.
            Dim lPreselected As SAPConsBase.CValue = Nothing
            w.Answer("frmValue", Sub(f)
                                     Dim lGrid As DataGridView = Workbench.Find(Of DataGridView)(f, "gridData")
                                     lPreselected = CType(lGrid.SelectedRows(0).DataBoundItem, SAPConsBase.CValue)
                                     lGrid.ClearSelection()
                                     lGrid.Rows(2).Selected = True
                                     Workbench.Press(f, "cmdOK")
                                 End Sub)
            ' The macro bound to Ctrl+H is run directly, because no key press is simulated.
            w.Session.Application.Run(w.Session.Application.OnKeyMacro("^{H}"))
            Wait()
            Assert.Empty(w.Unanswered)
            Assert.Equal({"4712", "IT services Europe"}, {lPreselected.ValueId, lPreselected.Description})
            Assert.Equal("4713", BelriRen.CSapCellFormula.ParseFormula(Formula(w, "B6")).ValueId)
            ' B5 still holds 4711, so only the selected cell changed.
            Assert.Equal("4711", BelriRen.CSapCellFormula.ParseFormula(Formula(w, "B5")).ValueId)
        End Using
    End Sub

    <Fact>
    Public Sub TheCellsDropDownEvaluatesTheF4ValidationAndOpensTheValueHelp()
        Using w As New Workbench()
            Dim lHeader As BelriRen.CMatrixHeader = StartWithMatrix(w)
            WriteCostCentres(w, lHeader, "B5", "4711", "4712")
            w.Sheet.Range("B6").Select()
            Choose(w, {"4713"})
            ' DropDownValues for B6 opens the value help, which the Choose answer sets to 4713,
            ' and returns an empty list.
            Dim lList As String() = ExcelHost.CMainForm.DropDownValues(w.Sheet.Range("B6"))
            Wait()
            Assert.Empty(w.Unanswered)
            Assert.Empty(lList)
            Assert.Equal("4713", BelriRen.CSapCellFormula.ParseFormula(Formula(w, "B6")).ValueId)
        End Using
    End Sub

    <Fact>
    Public Sub F4OnAStructureCellOpensTheStructuresDialog()
        Using w As New Workbench()
            StartWithMatrix(w)
            InsertSet(w, "FRONT")
            w.Sheet.Range("B6").Select()
            ' Starts at -1, so a dialog that never opened can be told apart from one with no rows.
            Dim lDetails As Integer = -1
            w.Answer("frmStructures", Sub(f)
                                          lDetails = Workbench.Find(Of DataGridView)(f, "gridStructureDetail").Rows.Count
                                          Workbench.Press(f, "btnCancel")
                                      End Sub)
            ' The F4 macro run on the set's cell B6 opens frmStructures, whose detail grid holds
            ' one row for the set.
            w.Session.RunMacro("FormulaSapF4Help", False)
            Wait()
            Assert.Empty(w.Unanswered)
            Assert.Equal(1, lDetails)
        End Using
    End Sub

    <Fact>
    Public Sub DeletingAStructureInTheDialogClearsItsCells()
        Using w As New Workbench()
            StartWithMatrix(w)
            InsertSet(w, "OVERHEAD")
            ' Deleting the structure and pressing OK raises Apply changes. Yes clears B5 and B6
            ' and removes the structure from M1.
            w.Answer("frmStructures", Sub(f)
                                          Workbench.Press(f, "tsbDelete")
                                          Workbench.Press(f, "OKButton")
                                      End Sub)
            w.Answer("Apply changes", Sub(f) Workbench.Press(f, "Yes"))
            w.Ribbon.btnStructures.PerformClick()
            Wait()
            Assert.Empty(w.Unanswered)
            Assert.Equal({"", ""}, {Formula(w, "B5"), Formula(w, "B6")})
            Assert.Empty(w.Workbook.Structures.GetStructuresForMatrix(w.Workbook.MatrixHeaders.GetMatrixHeader("Sheet1", "M1")))
        End Using
    End Sub

    <Fact>
    Public Sub RefreshRereadsTheSetFromSapAndRewritesItsCells()
        Using w As New Workbench()
            StartWithMatrix(w)
            InsertSet(w, "FRONT")
            ' The current system's data in memory is reached through its private m_Data field, and
            ' FRONT is given a third member. Three rows can appear only if the refresh reads the
            ' system again.
            Dim lData As Xml.Linq.XElement = CType(GetType(SAPConsBase.CSapSystem).GetField("m_Data", Reflection.BindingFlags.NonPublic Or Reflection.BindingFlags.Instance).GetValue(SAPConsBase.CSapSystem.Current), Xml.Linq.XElement)
            lData.Descendants("Set").Single(Function(s) CStr(s.Attribute("id")) = "FRONT").SetAttributeValue("members", "4711,4712,4713")
            w.Answer("frmStructures", Sub(f)
                                          Workbench.Press(f, "tsbRefresh")
                                          Workbench.Press(f, "btnCancel")
                                      End Sub)
            w.Ribbon.btnStructures.PerformClick()
            Wait()
            Assert.Empty(w.Unanswered)
            Assert.Equal({"Administration Europe", "IT services Europe", "Sales office Europe"}, {Shown(w, "B5"), Shown(w, "B6"), Shown(w, "B7")})
        End Using
    End Sub

    <Fact>
    Public Sub RefreshKeepsTwoMembersShownWithIdDownTheColumn()
        Using w As New Workbench()
            StartWithMatrix(w)
            ' With ids shown, each member takes a key column and a text column. After the refresh
            ' the two members stay in B5:C6, one per row.
            InsertSet(w, "FRONT", Sub(f) Workbench.Find(Of CheckBox)(f, "chkShowID").Checked = True)
            w.Answer("frmStructures", Sub(f)
                                          Workbench.Press(f, "tsbRefresh")
                                          Workbench.Press(f, "btnCancel")
                                      End Sub)
            w.Ribbon.btnStructures.PerformClick()
            Wait()
            Assert.Empty(w.Unanswered)
            Assert.Equal({"4712", "IT services Europe", "4713", "Sales office Europe"}, {Shown(w, "B5"), Shown(w, "C5"), Shown(w, "B6"), Shown(w, "C6")})
        End Using
    End Sub

    <Fact>
    Public Sub ChangeChoosesAnotherSetAndApplyRewritesTheCells()
        Using w As New Workbench()
            StartWithMatrix(w)
            InsertSet(w, "FRONT")
            w.Answer("frmStructures", Sub(f)
                                          ' tsbChange opens frmValueSelector, which is answered
                                          ' with set OVERHEAD. OK then raises Apply changes, and
                                          ' Yes rewrites the cells with the members of OVERHEAD.
                                          Workbench.Press(f, "tsbChange")
                                          Workbench.Press(f, "OKButton")
                                      End Sub)
            w.Answer("frmValueSelector", Sub(f)
                                             Dim lGrid As DataGridView = Workbench.Find(Of DataGridView)(f, "gridData")
                                             lGrid.ClearSelection()
                                             lGrid.Rows.Cast(Of DataGridViewRow)().Single(Function(r) CType(r.DataBoundItem, SAPConsBase.CValue).ValueId = "OVERHEAD").Selected = True
                                             Workbench.Press(f, "btnOk")
                                         End Sub)
            w.Answer("Apply changes", Sub(f) Workbench.Press(f, "Yes"))
            w.Ribbon.btnStructures.PerformClick()
            Wait()
            Assert.Empty(w.Unanswered)
            Assert.Equal({"Administration Europe", "IT services Europe"}, {Shown(w, "B5"), Shown(w, "B6")})
            ' The ObjectId in B5 leads to the structure, whose first characteristic now holds
            ' OVERHEAD.
            Dim lStructure As BelriRen.CStructure = w.Workbook.Structures.GetStructure(BelriRen.CSapCellFormula.ParseFormula(Formula(w, "B5")).ObjectId)
            Assert.Equal("OVERHEAD", lStructure.StructureCharList.First().Values(0).Value)
        End Using
    End Sub

    <Fact>
    Public Sub AMatrixWithoutStructuresSaysSoAndShowsNoDialog()
        Using w As New Workbench()
            StartWithMatrix(w)
            InsertSet(w, "FRONT")
            ' M2 is created and made active with no structure, while FRONT belongs to M1.
            w.Workbook.MatrixHeaders.NewMatrix("Sheet1", "M2", "CS")
            w.Workbook.ActiveMatrixes.SetActiveMatrixName("Sheet1", "M2")
            w.Workbook.UpdateRibbon()
            Dim lText As String = Nothing
            ' This box is matched by its caption, BelriRen, in the same way as Characteristic
            ' range and Cell: B5 above.
            w.Answer("BelriRen", Sub(f)
                                                  lText = CStr(f.GetType().GetField("msgbox_text", Reflection.BindingFlags.NonPublic Or Reflection.BindingFlags.Instance).GetValue(f))
                                                  Workbench.Press(f, "OK")
                                              End Sub)
            w.Ribbon.btnStructures.PerformClick()
            Wait()
            Assert.Empty(w.Unanswered)
            Assert.Equal("Matrix M2 has no structures.", lText)
            ' Only a visible frmStructures would count as the dialog being shown.
            Assert.False(Application.OpenForms.OfType(Of Form)().Any(Function(f) f.Name = "frmStructures" AndAlso f.Visible))
        End Using
    End Sub

    <Fact>
    Public Sub ModifyObjectChangesTheSetAndItsQueuedRefreshRewritesTheCells()
        Using w As New Workbench()
            StartWithMatrix(w)
            InsertSet(w, "FRONT")
            ' ModifyObject switches the set in B5 to OVERHEAD with compound 1000. The rewrite is
            ' queued, so ten rounds of Wait, about three seconds, let it run.
            w.Session.RunMacro("ModifyObject", w.Sheet.Range("B5"), True, "OVERHEAD", New String() {"1000"})
            For i As Integer = 1 To 10
                Wait()
            Next
            Assert.Equal({"Administration Europe", "IT services Europe"}, {Shown(w, "B5"), Shown(w, "B6")})
            Assert.Equal("4711", BelriRen.CSapCellFormula.ParseFormula(Formula(w, "B5")).ValueId)
        End Using
    End Sub

    <Fact>
    Public Sub FormulasShowCachedTextsAndAttributesFromSap()
        Using w As New Workbench()
            ' Before the logon there is no cached text, so the formula shows the placeholder # ???
            ' #. Once the account has been chosen, entering the same formula again recalculates
            ' it, and it shows the cached text.
            w.Sheet.Range("B2").Formula = "=SAPCell(""ACCOUNT"",""430000"",0,"""","""","""","""",0,0,"""",0,False,False,14)"
            Assert.Equal("# ??? #", Shown(w, "B2"))
            Dim lHeader As BelriRen.CMatrixHeader = StartWithMatrix(w)
            w.Sheet.Range("B5").Select()
            Choose(w, {"430000"})
            w.Answer("Characteristic range", Sub(f) Workbench.Press(f, "Yes"))
            Click(w.Ribbon.mnuSingleValues, "ACCOUNT")
            w.Sheet.Range("B2").Formula = w.Sheet.Range("B2").Formula
            Assert.Equal({"Salaries and wages", "Salaries and wages"}, {Shown(w, "B5"), Shown(w, "B2")})
            WriteCostCentres(w, lHeader, "B7", "4713")
            ' C8 refers to the empty B8, so its attribute shows nothing.
            w.Sheet.Range("C7").Formula = "=SAPCellAttribute(""CS"",""COSTCENTER"",""RESP"",B7,1,""COAREA"",""1000"")"
            w.Sheet.Range("C8").Formula = "=SAPCellAttribute(""CS"",""COSTCENTER"",""RESP"",B8,1,""COAREA"",""1000"")"
            Assert.Equal({"Schmidt", ""}, {Shown(w, "C7"), If(Shown(w, "C8"), "")})
        End Using
    End Sub

    <Fact>
    Public Sub MatrixFunctionsEchoAndModifySapCell()
        Using w As New Workbench()
            StartWithMatrix(w)
            ' For the new M1, SAPScale gives 1 and SAPDate an empty value.
            w.Sheet.Range("A1").Formula = "=SAPScale(""Sheet1"",""M1"")"
            w.Sheet.Range("A2").Formula = "=SAPDate(""Sheet1"",""M1"")"
            Assert.Equal(1.0, CDbl(w.Sheet.Range("A1").Value))
            Assert.Equal("", If(Shown(w, "A2"), ""))
            Assert.Equal("x", w.Session.RunMacro("FormulaSapEcho", "x"))
            ' With no formula given, ModifySAPCell builds a new SAPCell that refers to B2 as $B$2.
            ' Given the formula with $B$2 replaced by "400000", it puts in the id 470000 and sets
            ' the eleventh argument to 2. A formula other than SAPCell yields an empty string.
            Dim lNew As String = CStr(w.Session.RunMacro("ModifySAPCell", "", "ACCOUNT", w.Sheet.Range("B2"), Nothing, "1", 14, ""))
            Assert.Equal("=SAPCell(""ACCOUNT"",$B$2,0,"""","""","""","""",0,8,"""",0,True,False,14)", lNew)
            Assert.Equal("=SAPCell(""ACCOUNT"",""470000"",0,"""","""","""","""",0,8,"""",2,True,False,14)",
                         w.Session.RunMacro("ModifySAPCell", lNew.Replace("$B$2", """400000"""), "", "470000", 2, Nothing, Nothing, ""))
            Assert.Equal("", w.Session.RunMacro("ModifySAPCell", "=SUM(A1)", "", "470000", Nothing, Nothing, Nothing, ""))
        End Using
    End Sub

#End Region

#Region "Rules"

    <Fact>
    Public Sub CellFormulaBuildsThePlainValueOnlyForASimpleKeyAndParsesBothForms()
        ' A plain key is written as a constant, not a formula. An id with a leading zero gets an
        ' apostrophe so that the sheet keeps it as text: 0430 becomes '0430, while 430000 stays
        ' bare.
        Dim lFormula As New BelriRen.CSapCellFormula With {.CharId = "ACCOUNT", .ValueId = "0430"}
        Assert.Equal("'0430", lFormula.BuildFormula())
        lFormula.ValueId = "430000"
        Assert.Equal("430000", lFormula.BuildFormula())
        ' A text type and a compound value make the builder write a full formula, which parses
        ' back to the same fields with an empty Reference.
        lFormula.TextType = SAPConsBase.TextType.Medium
        lFormula.CompoundChar = "1000@X"
        Dim lParsed As BelriRen.CSapCellFormula = BelriRen.CSapCellFormula.ParseFormula(lFormula.BuildFormula())
        Assert.Equal({"ACCOUNT", "430000", "1000@X", ""}, {lParsed.CharId, lParsed.ValueId, lParsed.CompoundChar, lParsed.Reference})
        Assert.Equal(SAPConsBase.TextType.Medium, lParsed.TextType)
        ' With a Reference, the formula carries the cell in place of the id, so the parsed ValueId
        ' is empty.
        lFormula.Reference = "B7"
        lParsed = BelriRen.CSapCellFormula.ParseFormula(lFormula.BuildFormula())
        Assert.Equal({"B7", ""}, {lParsed.Reference, lParsed.ValueId})
        ' ParseFormula returns Nothing for a formula that is not SAPCell.
        Assert.Null(BelriRen.CSapCellFormula.ParseFormula("=SUM(B7)"))
    End Sub

    <Fact>
    Public Sub KeyTextShowsTheValueSpaceForEmptyAndTheCacheMatchesCompoundPatterns()
        Using w As New Workbench()
            StartWithMatrix(w)
            ' The empty compound id @@ shows SPACE, and @1000@4711 shows the id after its compound
            ' part, indented by two spaces.
            w.Sheet.Range("A1").Formula = "=SAPCell(""COSTCENTER"",""@@"",0,"""","""","""","""",0,0,"""",0,False,False,0)"
            w.Sheet.Range("A2").Formula = "=SAPCell(""COSTCENTER"",""@1000@4711"",0,"""","""","""","""",0,0,"""",1,False,False,0)"
            Assert.Equal({"SPACE", "  4711"}, {Shown(w, "A1"), Shown(w, "A2")})
            Dim lCache As New BelriRen.CCacheValues()
            ' A text cached under the pattern 10@@ is found for 4711 with compound 1000, while
            ' 4712 has no cached text and gets the placeholder.
            lCache.AddText("COSTCENTER", "4711", "10@@", "Admin", SAPConsBase.TextType.Short)
            Assert.Equal("Admin", lCache.GetText("COSTCENTER", "4711", SAPConsBase.TextType.Short, "1000"))
            Assert.Equal("# ??? #", lCache.GetText("COSTCENTER", "4712", SAPConsBase.TextType.Short, "1000"))
        End Using
    End Sub

#End Region
End Class
