Imports System.Windows.Forms
Imports Excel = Microsoft.Office.Interop.Excel

''' <summary>
''' Shared helpers that bind worksheet ranges to SAP characteristics through named ranges and keep
''' the dropdowns, text cells and structures beside them in step.
''' </summary>
Friend Class CSapRange

  'Logger
  Private Shared ReadOnly m_Log As SAPConsBase.Logging.ILog = SAPConsBase.Logging.CLogManager.GetLogger(GetType(CSapRange))

#Region " Internal methods for range handling "

  ''' <summary>
  ''' Creates a Excel SAP area of Excel Range
  ''' </summary>
  ''' <param name="aArea">Excel Range as string</param>
  ''' <param name="aInputCharId">SAP Char ID</param>
  ''' <param name="aMatrixHeader">SAP Matrix</param>
  ''' <param name="aBruteForce">No Warning Message</param>
  ''' <param name="aKeepContent">Keep the Range Content</param>
  ''' <param name="aOnlyValidFormulas">Include only the range with a formula if the result is a single cell</param>
  ''' <param name="aSilence">No warning of saving settings and no MsgBox for range creation</param>
  ''' <remarks>An extra formula will be added to each cell</remarks>
  Public Shared Sub CreateRange(ByVal aArea As String, _
                                ByVal aInputCharId As String, _
                                ByVal aMatrixHeader As CMatrixHeader, _
                                Optional ByVal aBruteForce As Boolean = False, _
                                Optional ByVal aKeepContent As Boolean = False, _
                                Optional ByVal aOnlyValidFormulas As Boolean = False, _
                                Optional ByVal aSilence As Boolean = False, _
                                Optional ByVal aQuick As Boolean = False)
    'Create new or extend existing Excel named range

    'Build Excel range name
    Dim mRngName As String = (New CSapRangeName(aInputCharId, aMatrixHeader.SheetCodeName, aMatrixHeader.MatrixName)).BuildName()

    'Validate if Range shoud be created
    If aMatrixHeader.InteractiveMode = SAPConsBase.MatrixModeType.ReadOnly OrElse _
       aBruteForce OrElse _
       aSilence OrElse _
       MessageBox.Show(R3Text("OW1") & " " & R3Text("OW2") & " " & R3Text("OW3") & Environment.NewLine & Environment.NewLine & _
                       R3Text("OW5") & " " & R3Text("OW6") & " " & R3Text("OW7"), _
                       R3Text("OW9"), MessageBoxButtons.YesNoCancel, MessageBoxIcon.Question) = DialogResult.Yes Then
      Dim mOldTopCellRow As Integer 'Range before new  :Top
      Dim mOldTopCellCol As Integer 'Range before new  :Left
      Dim mOldBotCellCol As Integer 'Range before new  :Right
      Dim mOldBotCellRow As Integer 'Range before new  :Bottom

      'Get Worksheet by its code name
      Dim mWorksheet As Excel.Worksheet = Globals.ThisWorkbook.GetSheetForCodeName(aMatrixHeader.SheetCodeName)
      Dim mExRange As Excel.Range
      Dim mNewRange As Excel.Range
      Dim mNamedRanges As IEnumerable(Of String)
      Dim mRangeName As Excel.Name
      Dim mSubRange As Excel.Range

      'Check if named range and worksheet exist
      If mWorksheet IsNot Nothing Then

        'Check if the current named range for the char id is in this sheet
        mExRange = Globals.ThisWorkbook.GetReferencedRange(mRngName)
        If mExRange IsNot Nothing AndAlso Equals(mExRange.Worksheet, mWorksheet) Then

          'Create new range
          mNewRange = Globals.ThisWorkbook.GetAppRange(aArea)

          'If bruteforce is requested use the whole combined range as new created range
          If aBruteForce Then
            'Remove old and add new range
            DeleteRange(mExRange, mNewRange, aKeepContent)

          Else

            'Combine old and new range
            Dim mCombinedRange As Excel.Range = Globals.ThisWorkbook.RangeUnion(mExRange, mNewRange)

            'Get min and max col and row
            mOldTopCellCol = mWorksheet.Rows.Count
            mOldBotCellCol = 0
            mOldTopCellRow = mWorksheet.Rows.Count
            mOldBotCellRow = 0

            ' This builds the bounding box over all areas of the combined range. Example: areas
            ' B2:B4 and B7:B9 give columns 2..2 and rows 2..9. The start values (row count and 0)
            ' make the first area set both bounds.
            For Each mSubRange In mCombinedRange.Areas
              If mSubRange.Column < mOldTopCellCol Then
                mOldTopCellCol = mSubRange.Column
              End If
              If mSubRange.Column + mSubRange.Columns.Count - 1 > mOldBotCellCol Then
                mOldBotCellCol = mSubRange.Column + mSubRange.Columns.Count - 1
              End If
              If mSubRange.Row < mOldTopCellRow Then
                mOldTopCellRow = mSubRange.Row
              End If
              If mSubRange.Row + mSubRange.Rows.Count - 1 > mOldBotCellRow Then
                mOldBotCellRow = mSubRange.Row + mSubRange.Rows.Count - 1
              End If
            Next

            'Use combined range if it is a single cell or line of cells
            If mOldTopCellCol = mOldBotCellCol OrElse _
               mOldTopCellRow = mOldBotCellRow Then

              If aOnlyValidFormulas = True Then
                ' Implement that we only create Ranges based on valid formulas (Tickets 59224, 59448, 59569)
                Dim rawformulas(,) As Object
                Dim BwCheckWorksheet As Excel.Worksheet = Globals.ThisWorkbook.GetSheetForCodeName(aMatrixHeader.SheetCodeName)
                rawformulas = CType(CType(BwCheckWorksheet, Excel._Worksheet).Range(BwCheckWorksheet.Cells(mOldTopCellRow, mOldTopCellCol), BwCheckWorksheet.Cells(mOldBotCellRow, mOldBotCellCol)), Excel.Range).Formula

                If mOldTopCellCol = mOldBotCellCol Then
                  ' This scans the 1-based Formula array for the first cell holding a valid SAP
                  ' formula and moves the top there. Example: top 5, bottom 10, first valid at
                  ' index 3 gives top 7. When top equals bottom the loop does not run.
                  For Cell_Loop_Var As Integer = 1 To mOldBotCellRow - mOldTopCellRow
                    If CSapCellFormula.IsValidFormula(rawformulas(Cell_Loop_Var, 1).ToString) Then
                      mOldTopCellRow = mOldTopCellRow + Cell_Loop_Var - 1
                      Exit For
                    End If
                  Next

                  For Cell_Loop_Var As Integer = rawformulas.GetUpperBound(0) To 1 Step -1
                    If CSapCellFormula.IsValidFormula(rawformulas(Cell_Loop_Var, 1).ToString) Then
                      mOldBotCellRow = mOldBotCellRow - rawformulas.GetUpperBound(0) + Cell_Loop_Var
                      Exit For
                    End If
                  Next

                ElseIf mOldBotCellRow = mOldTopCellRow Then
                  For Cell_Loop_Var As Integer = 1 To mOldBotCellCol - mOldTopCellCol
                    If CSapCellFormula.IsValidFormula(rawformulas(1, Cell_Loop_Var).ToString) Then
                      mOldTopCellCol = mOldTopCellCol + Cell_Loop_Var - 1
                      Exit For
                    End If
                  Next

                  For Cell_Loop_Var As Integer = rawformulas.GetUpperBound(1) To 1 Step -1
                    If CSapCellFormula.IsValidFormula(rawformulas(1, Cell_Loop_Var).ToString) Then
                      mOldBotCellCol = mOldBotCellCol - rawformulas.GetUpperBound(1) + Cell_Loop_Var
                      Exit For
                    End If
                  Next
                End If

                'Delete validation for case only valid formulas
                mExRange.Validation.Delete()

              End If

              ' aArea is rebuilt from the bounding box with the sheet name quoted, so names with
              ' spaces stay valid. Example: 'Plan Data'!B2:B9.
              aArea = String.Format("'{0}'!{1}", _
                                    mWorksheet.Name, _
                                    Globals.ThisWorkbook.GetAppRangeAddress(mWorksheet.GetCell(mOldTopCellRow, mOldTopCellCol), _
                                                                            mWorksheet.GetCell(mOldBotCellRow, mOldBotCellCol)))
            Else
              'Remove old and add new range
              DeleteRange(mExRange, mNewRange, aKeepContent)
            End If

          End If

        End If

        ' The names that share this range are collected before Names.Add redefines mRngName. After
        ' the redefinition the lookup would see the new area, so these names could not be
        ' re-pointed below.
        mNamedRanges = Globals.ThisWorkbook.GetReferencedRangeNameList(mRngName)
        'Create Range
        mRangeName = Globals.ThisWorkbook.Names.Add(mRngName, "=" & aArea)
        AddF4Help(mRangeName.RefersToRange, mWorksheet.GetCodeName, aMatrixHeader.MatrixName, aQuick)

        ' Every name that referred to the old range is moved to the new area, so shared names stay
        ' in step.
        For Each mNamedRange As String In mNamedRanges
          Globals.ThisWorkbook.Names.Add(mNamedRange, "=" & aArea)
        Next
        mRangeName.RefersToRange.Style = ThisWorkbook.CellStyle.SAPKey.ToString

        ' A single column or single cell has its text cells to the right, and a single row has
        ' them below. A block gets no text styling.
        Dim mCharDescCell As Excel.Range = Nothing
        If mRangeName.RefersToRange.Columns.Count = 1 Then
          mCharDescCell = mRangeName.RefersToRange.Offset(0, 1)
        ElseIf mRangeName.RefersToRange.Rows.Count = 1 Then
          mCharDescCell = mRangeName.RefersToRange.Offset(1, 0)
        End If

        If mCharDescCell IsNot Nothing Then
          For Each mCell As Excel.Range In mCharDescCell
            ' Only text cells with a valid SAP formula and a text type other than Notext get the
            ' SAPText style.
            If CSapCellFormula.IsValidFormula(mCell.Formula) AndAlso CSapCellFormula.ParseFormula(mCell.Formula).TextType <> SAPConsBase.TextType.Notext Then
              mCell.Style = ThisWorkbook.CellStyle.SAPText.ToString
            End If
          Next
        End If

        'Add value help
        Dim mCharacteristic As CCharacteristic = aMatrixHeader.Characteristics.SingleOrDefault(Function(p) String.Compare(p.CharId, aInputCharId, StringComparison.InvariantCulture) = 0)

        ' A char id that is not in the matrix gets no description and no range link.
        If mCharacteristic IsNot Nothing Then
          mCharacteristic.CharDesc = Globals.ThisWorkbook.LocalCache.GetText(String.Empty, aInputCharId, SAPConsBase.TextType.Default, String.Empty)
          ' Value stores the range name; GetCompound resolves it back to a cell value.
          mCharacteristic.Value = mRngName
        End If

      End If
    End If

  End Sub

  ''' <summary>
  ''' Adds F4 help to this cell and column text to SAP values
  ''' </summary>
  ''' <param name="aRange">Excel Range</param>
  ''' <param name="aSheetName">Sheet code name</param>
  ''' <param name="aMatrixName">SAP matrix name</param>
  Public Shared Sub AddF4Help(ByVal aRange As Excel.Range,
                              ByVal aSheetName As String,
                              ByVal aMatrixName As String,
                              Optional aIsQuick As Boolean = False)
    ' For each F4 help, we will also create a differtent structure to filter for a specific display value.
    Dim newStructure As CStructure
    ' This maps an original structure id to its copy's id, so a structure shared by several cells
    ' is copied once and all those cells get the same new id.
    Dim objIDDictionairy As New Dictionary(Of Integer, Integer)
    Dim lNewId As Integer = 0
    Dim bIsFirstInstance As Boolean = True

    ' F4 handling stays disabled while validations and formulas change; the Finally block below
    ' re-enables it even if an exception is thrown.
    Globals.ThisWorkbook.IsF4Disabled = True

    Try

      'Remove all previous valications     
      aRange.Validation.Delete()

      ' Quick mode skips the per-cell formula and structure rewrite; only the dropdown is added.
      If Not aIsQuick Then
        For Each mExCell As Excel.Range In aRange.Cells

          If CSapCellFormula.IsValidFormula(mExCell.Formula) Then
            Dim cellFormula As CSapCellFormula = CSapCellFormula.ParseFormula(mExCell.Formula)

            'Add F4 help to range only once
            If bIsFirstInstance Then
              ' The list validation is applied to the whole range once, at the first cell with a
              ' valid SAP formula.
              aRange.Validation.Add(Excel.XlDVType.xlValidateList, , ,
                                    "=" & "SAPFuncF4Help")
              bIsFirstInstance = False
            End If

            'Check if a structure is specified.
            If cellFormula.ObjectId <> Nothing Then
              ' A structure with an empty sheet name comes from the server. Its id is dropped from
              ' the formula so the cell keeps its filters. A structure on another sheet is copied
              ' to this sheet and assigned to the matrix, and the original is removed.
              Dim currStructure As CStructure = Globals.ThisWorkbook.Structures.GetStructure(cellFormula.ObjectId)
              Dim strStructureSheet As String = currStructure.SheetName

              'Check if there is something to do
              If (0 <> String.Compare(strStructureSheet, aSheetName, StringComparison.InvariantCulture)) Then
                'The structure is defined on another sheet. That is imported from the server and no hierarchy is open.
                If String.IsNullOrEmpty(strStructureSheet) Then
                  'The structure is imported from the server, we remove it because we would like to keep the filters
                  cellFormula.ObjectId = Nothing

                  'Rebuild cell formula
                  mExCell.Formula = cellFormula.BuildFormula
                Else
                  'When the hierarchy is open, it is normal that the structure is "Located" on the hierarchy sheet, but at the hierarchy creation i will copy it in order to set a display value.
                  If (Not objIDDictionairy.TryGetValue(currStructure.ObjectID, lNewId)) Then
                    'Copy the original structures and give it a high ID
                    newStructure = Globals.ThisWorkbook.Structures.GetNewStructure(aSheetName)

                    currStructure.CopyTo(newStructure)

                    'Remove the original structure
                    Globals.ThisWorkbook.Structures.RemoveStructure(currStructure.ObjectID)

                    'Replace ObjectId with the new structure id
                    lNewId = newStructure.ObjectID

                    newStructure.AssignToMatrix(aMatrixName)

                    objIDDictionairy.Add(currStructure.ObjectID, lNewId)
                  End If

                  ' Cells sharing an original structure reuse the copy's id taken from the
                  ' dictionary.
                  cellFormula.ObjectId = lNewId

                  'Rebuild cell formula
                  mExCell.Formula = cellFormula.BuildFormula
                End If

              Else
                'The structure is already defined on the same sheet or has already been changed to the Hierarchy structure
                'do nothing

              End If
            End If
          End If
        Next

      End If

      ' If no cell had a valid SAP formula, or quick mode was used, the dropdown is still added,
      ' so every range gets it.
      If bIsFirstInstance Then
        aRange.Validation.Add(Excel.XlDVType.xlValidateList, , ,
                              "=" & "SAPFuncF4Help")
      End If

    Finally
      Globals.ThisWorkbook.IsF4Disabled = False
    End Try


  End Sub

  ''' <summary>
  ''' Returns list of structure ids referenced in aRange
  ''' </summary>
  ''' <param name="aRange">Excel Range</param>
  ''' <returns>List of integer or nothing if no structure referenced</returns>
  Public Shared Function GetObjIdsFromRange(ByVal aRange As Excel.Range) As IEnumerable(Of Integer)
    If aRange Is Nothing Then
      Throw New ArgumentNullException("aRange", "Parameter aRange is nothing.")
    End If

    Dim mResultList As New List(Of Integer)

    'Check if formula is string
    If TypeOf aRange.Formula Is String Then
      Dim mFormula As String = CStr(aRange.Formula)

      'Create formula object
      If CSapCellFormula.IsValidFormula(mFormula) Then
        Dim mCellFormula As CSapCellFormula = CSapCellFormula.ParseFormula(mFormula)

        'Add object id
        If mCellFormula.ObjectId <> Nothing Then
          mResultList.Add(mCellFormula.ObjectId)
        End If
      End If

      'Check if many cells are returned
    ElseIf TypeOf aRange.Formula Is Object(,) Then
      ' Formula returns a String for a single cell and a 2-D Object array for several cells. In
      ' the multi-cell branch duplicate ids are skipped.
      Dim mFormulaList As System.Collections.IEnumerator = CType(aRange.Formula, Object(,)).GetEnumerator()
      Do While mFormulaList.MoveNext()
        'Get formula
        Dim mFormula As String = CStr(mFormulaList.Current)

        'Create formula object
        If CSapCellFormula.IsValidFormula(mFormula) Then
          Dim mCellFormula As CSapCellFormula = CSapCellFormula.ParseFormula(mFormula)

          'Add object id
          If mCellFormula.ObjectId <> Nothing AndAlso Not mResultList.Contains(mCellFormula.ObjectId) Then
            mResultList.Add(mCellFormula.ObjectId)
          End If
        End If
      Loop
    End If

    ' This always returns a list; it is empty when no structure id is found or when Formula is
    ' neither shape.
    Return mResultList
  End Function

  ''' <summary>
  ''' Parses SAP range name and returns Char Id if parameters aSheetName and aMatrixName are same as defined in range.
  ''' </summary>
  ''' <param name="aRange">Excel Range</param>
  ''' <param name="aCharId">First aCharId will be populated with value. If many different aCharId will be found
  ''' aCharId will be populated with comma separated list of char ids and aShizophrenia will be used to populated the problem list.</param>
  ''' <param name="aWorksheetName">Sheet code name of the found range</param>
  ''' <param name="aMatrixName">Matrix name of the found range</param>
  ''' <param name="aShizophrenia">List of conflicting char ids</param>
  Public Shared Sub FindUsage(ByVal aRange As Excel.Range, ByRef aCharId As String, ByRef aWorksheetName As String, ByRef aMatrixName As String, ByRef aShizophrenia As String)

    'Loop through all range names
    Static mErrorMessageBuilder As New Text.StringBuilder()
    Dim mSheetName As String
    Dim mRngName As CSapRangeName
    Dim mCharId As String


    ' The Static builder lives on between calls, so it is reset here and seeded with the incoming
    ' conflict list.
    mErrorMessageBuilder.Length = 0
    mErrorMessageBuilder.Append(aShizophrenia)

    For Each mName As Excel.Name In Globals.ThisWorkbook.Names
      mSheetName = mName.Name
      ' This holds the name's RefersTo text, not a char id. It is used only to skip names whose
      ' reference ends in #REF!.
      mCharId = CStr(mName.RefersTo)
      If mCharId Is Nothing Then
        mCharId = String.Empty
      End If

      'Check if a named range
      If CSapRangeName.IsValidName(mSheetName) AndAlso _
         Not mCharId.EndsWith("#REF!", StringComparison.InvariantCulture) Then

        Dim mExRange As Excel.Range
        ' RefersToRange throws for names that do not refer to a range; such names are treated as
        ' having no range.
        Try
          mExRange = mName.RefersToRange
        Catch
          mExRange = Nothing
        End Try

        If mExRange IsNot Nothing AndAlso mExRange.Worksheet Is aRange.Worksheet Then
          Try
            ' Exceptions from the intersection are swallowed, so that name is simply not counted.
            If Globals.ThisWorkbook.RangeIntersect(aRange, mExRange) IsNot Nothing Then
              mRngName = CSapRangeName.ParseName(mSheetName)
              aWorksheetName = mRngName.SheetCodeName
              aMatrixName = mRngName.MatrixName

              'This should not happen
              If Not String.IsNullOrEmpty(aCharId) AndAlso String.Compare(mRngName.CharId, aCharId, StringComparison.InvariantCulture) <> 0 Then
                If mErrorMessageBuilder.Length = 0 Then
                  mErrorMessageBuilder.Append(aCharId)
                Else
                  mErrorMessageBuilder.Append(", ")
                  mErrorMessageBuilder.Append(aCharId)
                End If
              End If

              aCharId = mRngName.CharId
            End If

          Catch

          End Try

        End If

      End If

    Next

    aShizophrenia = mErrorMessageBuilder.ToString()
  End Sub

  ''' <summary>
  ''' Shows list of SAP values for current cell, called from F4 (Visible = True) or from cell with formula (Visible = False)
  ''' </summary>
  ''' <param name="aCell">Current cell</param>
  Public Shared Sub F4Help(ByVal aCell As Excel.Range, _
                           Optional ByVal aType As String = Nothing)

    'Get name of this cell, if called from F4
    If Globals.ThisWorkbook.IsConnected Then

      m_Log.Info("Call of function F4Help on cell: " & aCell.Worksheet.Name & " : " & aCell.AddressLocal())

      'Validate if only one cell is selected.
      If aCell.Count <> 1 Then

        'If info object does not exists text has not been loaded.
        If String.Compare(R3Text("M1C"), "M1C: TEXT_NOT_FOUND", StringComparison.InvariantCulture) = 0 Then
          'Select a single cell to use this function
          MessageBox.Show(R3Text("INT"), R3Text("SAX"), MessageBoxButtons.OK, MessageBoxIcon.Hand)
          ' R3Text returns "<key>: TEXT_NOT_FOUND" when the text is missing. The generic INT text
          ' is shown instead.
          Exit Sub
        Else
          MessageBox.Show(R3Text("M1C"), R3Text("SAX"), MessageBoxButtons.OK, MessageBoxIcon.Hand)
          Exit Sub
        End If

      End If

      Dim mCharId As String = String.Empty
      Dim mWorksheetName As String = String.Empty
      Dim mMatrixName As String = String.Empty
      Dim mShizophrenia As String = String.Empty
      'Find the char


      FindUsage(aCell, mCharId, mWorksheetName, mMatrixName, mShizophrenia)

      ' A cell covered by several characteristics is refused.
      If Not String.IsNullOrEmpty(mShizophrenia) Then

        'Show shizophrenia
        m_Log.Error("Call of function F4Help on cell which defines multiplee characteristics." & Environment.NewLine & _
                    "Cell address: " & aCell.Worksheet.Name & " : " & aCell.AddressLocal())

        'If info object does not exists text has not been loaded.
        If String.Compare(R3Text("MCU"), "MCU: TEXT_NOT_FOUND", StringComparison.InvariantCulture) = 0 Then
          'Cell contains many Characteristic IDs and cannot be used for F4 help. Contact SAP support.
          MessageBox.Show(R3Text("INT"), R3Text("SAX"), MessageBoxButtons.OK, MessageBoxIcon.Hand)
          Exit Sub
        Else
          MessageBox.Show(R3Text("MCU") & " " & R3Text("MCV") & Environment.NewLine & _
                          "Cell address: " & aCell.Worksheet.Name & " : " & aCell.AddressLocal(), _
                          R3Text("SAX"), MessageBoxButtons.OK, MessageBoxIcon.Hand)
          Exit Sub
        End If

      End If


      ' A cell outside every SAP range is only logged; the user sees no message.
      If String.IsNullOrEmpty(mCharId) OrElse String.IsNullOrEmpty(mWorksheetName) OrElse String.IsNullOrEmpty(mMatrixName) Then
        m_Log.Error("Call of function F4Help on cell without matrix definition." & Environment.NewLine & _
                     "Cell address: " & aCell.Worksheet.Name & " : " & aCell.AddressLocal())
        'Invoid sheet or missing matrix defintion.
        Exit Sub
      End If

      Dim mCellFormulaString As String = CStr(aCell.Formula)

      ' Content starting with "=" that is not an SAP formula is refused. Empty cells and constants
      ' go on to the dialog.
      If Not String.IsNullOrEmpty(mCellFormulaString) AndAlso _
         mCellFormulaString.StartsWith("=", StringComparison.InvariantCulture) AndAlso _
         Not CSapCellFormula.IsValidFormula(mCellFormulaString) Then
        m_Log.Error("Call of function F4Help on cell with invalid formula." & Environment.NewLine & _
                     "Cell address: " & aCell.Worksheet.Name & " : " & aCell.AddressLocal())
        MessageBox.Show(R3Text("F43") & " " & R3Text("F44") & Environment.NewLine & _
                        "Cell address: " & aCell.Worksheet.Name & " : " & aCell.AddressLocal(), _
                        R3Text("SAX"), MessageBoxButtons.OK, MessageBoxIcon.Information)
        'Invalid
        Exit Sub
      End If

      'Get the dialog - check if already exists
      Dim mValueHelpWindow As frmValue

      Dim mIsNew As Boolean
      ' The non-modal dialog is reused. It is refilled and shown only when it is new, has no
      ' active cell, or was last used on a different cell. Calling again on the same cell does
      ' nothing.
      mValueHelpWindow = CType(Globals.ThisWorkbook.GetInstanceOfNonModalForm(GetType(frmValue), mIsNew), frmValue)

      'Validate and refresh
      If mIsNew OrElse _
         mValueHelpWindow.ActiveCell Is Nothing OrElse _
         aCell.Column <> mValueHelpWindow.ActiveCell.Column OrElse _
         aCell.Row <> mValueHelpWindow.ActiveCell.Row Then

        Dim mFormula As CSapCellFormula = CSapCellFormula.ParseFormula(mCellFormulaString)

        Dim mValueId As String

        ' ParseFormula gives Nothing for content that is not an SAP formula; the raw cell text is
        ' then used as the value id.
        If mFormula Is Nothing Then

          mValueId = mCellFormulaString
          mValueHelpWindow.chkLazy.Enabled = False
          mValueHelpWindow.chkLazy.Checked = True

          ' The empty type follows the cell content. "S" means set, "H" means hierarchy, and
          ' anything else, including lowercase, means value set.
          If String.IsNullOrEmpty(aType) Then
            mValueHelpWindow.Environment = SAPConsBase.UsageType.ValueSet
            mValueHelpWindow.chkShowID.Checked = True
          ElseIf String.Compare(aType, "S", StringComparison.InvariantCulture) = 0 Then
            mValueHelpWindow.Environment = SAPConsBase.UsageType.Set
            mValueHelpWindow.chkAgg.Checked = True
          ElseIf String.Compare(aType, "H", StringComparison.InvariantCulture) = 0 Then
            mValueHelpWindow.Environment = SAPConsBase.UsageType.Hierarchy
          Else
            mValueHelpWindow.Environment = SAPConsBase.UsageType.ValueSet
          End If

        Else
          mValueId = mFormula.ValueId
          ' This relies on the numeric order of LazyCompoundType: values above LazyPossibleHry
          ' hide the checkbox, and values below LazyPossibleCompound disable it.
          If mFormula.LazyCompound > SAPConsBase.LazyCompoundType.LazyPossibleHry Then
            ' This should not happen
            mValueHelpWindow.chkLazy.Visible = False
            mValueHelpWindow.chkLazy.Tag = "hide"
          ElseIf mFormula.LazyCompound < SAPConsBase.LazyCompoundType.LazyPossibleCompound Then
            mValueHelpWindow.chkLazy.Enabled = False
          End If

          'Clear flags
          mValueHelpWindow.chkLazy.Checked = ((mFormula.LazyCompound And SAPConsBase.LazyCompoundType.LazyPossible) = SAPConsBase.LazyCompoundType.Default)

          ' A set flag wins over a hierarchy id; a formula with neither is a value set.
          If String.IsNullOrEmpty(aType) Then
            'Set usage type and set related checkbox
            If mFormula.IsSet Then
              mValueHelpWindow.Environment = SAPConsBase.UsageType.Set
              mValueHelpWindow.chkAgg.Checked = True
            ElseIf Not String.IsNullOrEmpty(mFormula.HierId) Then
              mValueHelpWindow.Environment = SAPConsBase.UsageType.Hierarchy
            Else
              mValueHelpWindow.Environment = SAPConsBase.UsageType.ValueSet
              mValueHelpWindow.chkShowID.Checked = True
            End If
          ElseIf String.Compare(aType, "S", StringComparison.InvariantCulture) = 0 Then
            mValueHelpWindow.Environment = SAPConsBase.UsageType.Set
            mValueHelpWindow.chkAgg.Checked = True
          ElseIf String.Compare(aType, "H", StringComparison.InvariantCulture) = 0 Then
            mValueHelpWindow.Environment = SAPConsBase.UsageType.Hierarchy
          Else
            mValueHelpWindow.Environment = SAPConsBase.UsageType.ValueSet
          End If
        End If

        Dim mMatrixHeader As CMatrixHeader = Globals.ThisWorkbook.MatrixHeaders.GetMatrixHeader(mWorksheetName, mMatrixName)

        If mFormula Is Nothing OrElse
            String.IsNullOrEmpty(mFormula.CompoundChar) Then

          mValueHelpWindow.SetExcelInfo(mMatrixHeader, mCharId, aCell, Nothing, True, mValueId, SAPConsBase.TextType.Notext)

        Else
          ' CompCharId and CompoundChar are parallel lists separated by "@". Example: "A@B" with
          ' "10@20" gives the pairs (A,10) and (B,20). If the counts differ, an error is shown and
          ' the dialog is not opened.
          Dim mCompoundCharIds As String() = mFormula.CompCharId.Split("@"c)
          Dim mCompoundValueIds As String() = mFormula.CompoundChar.Split("@"c)

          If mCompoundCharIds.Count <> mCompoundValueIds.Count Then
            MessageBox.Show("Incorrect compound within following SAP formula:" & Environment.NewLine & _
                            mCellFormulaString & Environment.NewLine & "Contact SAP support", _
                            R3Text("SAX"), MessageBoxButtons.OK, MessageBoxIcon.Error)
            Exit Sub
          End If

          Dim mCompound As New List(Of SAPConsBase.CCharIdValueId)(mCompoundCharIds.Length)
          For mCounter As Integer = 0 To mCompoundCharIds.Length - 1
            mCompound.Add(New SAPConsBase.CCharIdValueId() With {.CharId = mCompoundCharIds(mCounter),
                                                                 .ValueId = mCompoundValueIds(mCounter)})
          Next

          mValueHelpWindow.SetExcelInfo(mMatrixHeader, mCharId, aCell, mCompound, True, mValueId, mFormula.TextType)
        End If

        'Change cursor to wait cursor
        Dim mOldCursor As Excel.XlMousePointer = Globals.ThisWorkbook.AppCursor
        ' The old cursor is restored in the Finally block even if Show throws.
        Globals.ThisWorkbook.AppCursor = Excel.XlMousePointer.xlWait

        Try
          'Show dialgo
          mValueHelpWindow.Show()

        Finally
          'Dialog has been closed
          Globals.ThisWorkbook.AppCursor = mOldCursor

        End Try
      End If
    End If
  End Sub


  ''' <summary>
  ''' Formats value range, text and keys
  ''' </summary>
  ''' <param name="aRange">Value range</param>
  ''' <param name="aCommand">Menu entry</param>
  Public Shared Sub FormatCell(ByVal aRange As Excel.Range, _
                               ByVal aCommand As ContextMenuCommand)

    If aRange Is Nothing Then
      Throw New ArgumentNullException("aRange", "Parameter aRange is nothing.")
    End If

    Dim mCharId As String = String.Empty
    Dim mWorksheetName As String = String.Empty
    Dim mMatrixName As String = String.Empty
    Dim mShizophrenia As String = String.Empty

    'Find the char
    Globals.ThisWorkbook.FreezeExcel(False)

    ' The Finally block unfreezes Excel on every exit, including the early Exit Sub paths.
    Try

      FindUsage(aRange, mCharId, mWorksheetName, mMatrixName, mShizophrenia)


      'Build range name
      Dim mRangeName As String = (New CSapRangeName(mCharId, mWorksheetName, mMatrixName)).BuildName()

      'Get value range from name
      Dim mRange As Excel.Range = Globals.ThisWorkbook.GetReferencedRange(mRangeName)
      Dim mIsHorizontal As Boolean

      If mRange IsNot Nothing Then
        Dim mCellFormulaString As String
        ' Default here means no text command was given; every other command falls through to the
        ' hierarchy branch below.
        Dim mNewTextType As SAPConsBase.TextType = SAPConsBase.TextType.Default

        'Calculate text type
        Select Case aCommand
          Case ContextMenuCommand.Notext
            mNewTextType = SAPConsBase.TextType.Notext
          Case ContextMenuCommand.ShortText
            mNewTextType = SAPConsBase.TextType.Short
          Case ContextMenuCommand.MediumText
            mNewTextType = SAPConsBase.TextType.Medium
          Case ContextMenuCommand.LongText
            mNewTextType = SAPConsBase.TextType.Long
        End Select

        If mNewTextType <> SAPConsBase.TextType.Default Then
          'Validate text column
          If mRange.Columns.Count = 1 Then
            'Vertical
            If mRange.Rows.Count = 1 Then
              ' For a single cell, text goes to the right only when the right neighbour holds an
              ' SAP formula that references this cell; otherwise text goes below. mIsHorizontal
              ' True means the text cell is to the right.
              mIsHorizontal = False

              mCellFormulaString = CStr(mRange.Offset(0, 1).Formula)

              If CSapCellFormula.IsValidFormula(mCellFormulaString) _
                 AndAlso String.Compare(CSapCellFormula.ParseFormula(mCellFormulaString).Reference, mRange.Address(False, False), StringComparison.InvariantCulture) = 0 Then
                mIsHorizontal = True
              End If

            Else
              ' A multi-row single column keeps its text to the right. A single row keeps it
              ' below. Any other block is rejected with RT1.
              mIsHorizontal = True
            End If
          ElseIf mRange.Rows.Count = 1 Then
            mIsHorizontal = False
          Else
            'Wrong cell block
            MessageBox.Show(R3Message("RT1", mRange.Address()), _
                            R3Text("SAX"), _
                            MessageBoxButtons.OK, MessageBoxIcon.Error)
            Exit Sub
          End If

          ' Every cell must have an empty or matching text cell before anything is changed. The
          ' first failure shows RT2 and the whole command stops.
          For Each mRngCell As Excel.Range In mRange
            If Not IsTextCell(mRngCell, If(mIsHorizontal, SAPConsBase.DirectionType.Horizontal, SAPConsBase.DirectionType.Vertical), True) Then
              If mIsHorizontal Then
                MessageBox.Show(R3Message("RT2", mRange.Offset(0, 1).Address()), _
                                R3Text("SAX"), _
                                MessageBoxButtons.OK, MessageBoxIcon.Error)
              Else
                MessageBox.Show(R3Message("RT2", mRange.Offset(1, 0).Address()), _
                                R3Text("SAX"), _
                                MessageBoxButtons.OK, MessageBoxIcon.Error)
              End If

              Exit Sub
            End If
          Next

          'Load missing text into cache
          Dim mMatrixHeader As CMatrixHeader = Globals.ThisWorkbook.MatrixHeaders.GetMatrixHeader(mWorksheetName, mMatrixName)
          ' mDefinitionList makes CharValueList run once per distinct compound key. The texts are
          ' cached before the text formulas are written below.
          Dim mDefinitionList As New List(Of String)
          For Each mCell As Excel.Range In mRange
            mCellFormulaString = CStr(mCell.Formula)
            If Not String.IsNullOrEmpty(mCellFormulaString) Then
              'Check usage
              Dim mCellUsage As SAPConsBase.UsageType = GetUsage(mCell)

              '1 to many result
              Dim mCompoundList As New List(Of SAPConsBase.CCharIdValueId)
              ' A cell whose compound cannot be resolved is skipped for text loading.
              If GetCompound(mMatrixHeader, mCharId, mCellUsage, mCell, mCompoundList) Then
                Dim mCompoundChar As String = GetCompoundChar(mCompoundList)

                'Get Texts
                If Not mDefinitionList.Contains(mCompoundChar) Then
                  'Get Texts
                  mDefinitionList.Add(mCompoundChar)
                  Dim mValueList As IEnumerable(Of SAPConsBase.CValue) = Globals.ThisWorkbook.SAPConnection.CharValueList(mMatrixHeader.AspectId, mCharId, mCompoundList, mNewTextType)

                  For Each mValue As SAPConsBase.CValue In mValueList
                    Globals.ThisWorkbook.LocalCache.AddText(mCharId, mValue.ValueId, mCompoundChar, mValue.Description, mNewTextType)
                  Next

                End If
              End If
            End If
          Next

          'Loop all cells
          For Each mCell As Excel.Range In mRange
            Dim mTextCell As Excel.Range = Nothing
            Dim mFormula As String = Nothing
            Dim mNewFormulaString As String

            If mIsHorizontal Then
              mTextCell = mCell.Offset(0, 1)
            Else
              mTextCell = mCell.Offset(1, 0)
            End If

            mFormula = CStr(mTextCell.Formula)
            mCellFormulaString = CStr(mCell.Formula)
            Dim mCellFormula As New CSapCellFormula

            'Text column
            If mNewTextType <> SAPConsBase.TextType.Notext AndAlso mFormula = String.Empty Then
              'Newly added cell

              'Check the cell transacitons
              Dim mCellUsage As SAPConsBase.UsageType = GetUsage(mCell)

              ' An empty text cell gets a new formula. For a value set it is built from the char
              ' id and compound, and the cell is skipped if the compound cannot be resolved.
              ' Hierarchy and set cells copy the value cell's formula.
              If mCellUsage = SAPConsBase.UsageType.ValueSet Then
                mCellFormula.CharId = mCharId

                'Get compound for value cell
                Dim mCompoundList As New List(Of SAPConsBase.CCharIdValueId)
                If GetCompound(mMatrixHeader, mCharId, mCellUsage, mCell, mCompoundList) Then
                  mCellFormula.CompoundChar = GetCompoundChar(mCompoundList)
                  mCellFormula.CompCharId = GetCompCharId(mCompoundList)
                Else
                  'Next value cell
                  Continue For
                End If

              ElseIf mCellUsage = SAPConsBase.UsageType.Hierarchy OrElse mCellUsage = SAPConsBase.UsageType.Set Then
                mCellFormula = CSapCellFormula.ParseFormula(mCellFormulaString)

                'Get related char id value id
                mCellFormula.Reference = mCell.Address(False, False)

              End If

              ' The reference is set in every branch and is the value cell's relative address, for
              ' example "B5".
              mCellFormula.Reference = mCell.Address(False, False)
              mCellFormula.TextType = mNewTextType

              'Add new formula
              mNewFormulaString = mCellFormula.BuildFormula()
              ' The text cell is written only when its formula changes; "General" and the SAPText
              ' style are set with it.
              If String.Compare(mNewFormulaString, mFormula, StringComparison.InvariantCulture) <> 0 Then
                mTextCell.Formula = mNewFormulaString
                mFormula = mNewFormulaString
                mTextCell.NumberFormat = "General"

                mTextCell.Style = ThisWorkbook.CellStyle.SAPText.ToString
              End If
            End If

            ' Any valid text formula, new or existing, gets the new text type. For Notext,
            ' ChangeTextType clears the text cell's content and formats.
            If mFormula <> String.Empty AndAlso _
               CSapCellFormula.IsValidFormula(mFormula) Then
              'Change text type
              ChangeTextType(mCell, mIsHorizontal, mNewTextType)
            End If
          Next

        Else 'No text command -> hierarchy settings

          For Each mCell As Excel.Range In mRange
            mCellFormulaString = CStr(mCell.Formula)
            If CSapCellFormula.IsValidFormula(mCellFormulaString) Then
              Dim mFormula As CSapCellFormula = CSapCellFormula.ParseFormula(mCellFormulaString)

              Select Case aCommand
                Case ContextMenuCommand.HryIntendYes, ContextMenuCommand.HryIntendNo
                  ' "No" clears the indent, and "Yes" indents by the hierarchy level.
                  mFormula.Indent = If(aCommand = ContextMenuCommand.HryIntendNo, Nothing, mFormula.HierLevel)
                Case ContextMenuCommand.HryForSelectionNo, ContextMenuCommand.HryForSelectionYes
                  Dim mLazyFlag As SAPConsBase.LazyCompoundType = mFormula.LazyCompound

                  If aCommand = ContextMenuCommand.HryForSelectionNo Then
                    ' Only the LazyRequested bit is cleared or set; the other lazy flags are kept.
                    mLazyFlag = mLazyFlag And Not SAPConsBase.LazyCompoundType.LazyRequested
                  Else
                    mLazyFlag = mLazyFlag Or SAPConsBase.LazyCompoundType.LazyRequested
                  End If

                  mFormula.LazyCompound = mLazyFlag

              End Select

              mCell.Formula = mFormula.BuildFormula()

            End If
          Next

        End If

      End If


    Finally
      Globals.ThisWorkbook.UnFreezeExcel()
    End Try

  End Sub

  ''' <summary>
  ''' Returns TRUE if the aRange does not intersect with other ranges
  ''' </summary>
  ''' <param name="aRange">New Range</param>
  ''' <returns>True if the range can be used</returns>
  Public Shared Function IsRangeIntersectionsOK(ByVal aRange As Excel.Range) As Boolean
    Dim mSheetName As String
    Dim mCharId As String

    ' Any SAP named range on the same sheet that overlaps gives False, including the range's own
    ' name. Names with #REF! or without a range are skipped.
    For Each mName As Excel.Name In Globals.ThisWorkbook.Names
      mSheetName = mName.Name
      mCharId = CStr(mName.RefersTo)
      If mCharId Is Nothing Then
        mCharId = String.Empty
      End If

      'Check if a named range
      If CSapRangeName.IsValidName(mSheetName) AndAlso _
         Not mCharId.EndsWith("#REF!", StringComparison.InvariantCulture) Then

        Dim mExRange As Excel.Range
        Try
          mExRange = mName.RefersToRange
        Catch
          mExRange = Nothing
        End Try

        If mExRange IsNot Nothing AndAlso mExRange.Worksheet Is aRange.Worksheet Then
          Try
            If Globals.ThisWorkbook.RangeIntersect(aRange, mExRange) IsNot Nothing Then

              Return False
            End If

          Catch

          End Try

        End If

      End If
    Next

    'If no intersect found
    Return True
  End Function


  ''' <summary>
  ''' Checks if the new range checks the requirements.
  ''' </summary>
  ''' <param name="aInputCharId">SAP characteristic Id</param>
  ''' <param name="aMatrixHeader">SAP matrix</param>
  ''' <param name="aNewRange">New range</param>
  ''' <param name="aDirection">Value direction, if none select the possibility to add to a one dimensional range.</param>
  ''' <returns>True if the new range can be used</returns>
  Public Shared Function CheckNewRange(ByVal aInputCharId As String, ByVal aMatrixHeader As CMatrixHeader, ByVal aNewRange As Excel.Range, Optional ByVal aDirection As SAPConsBase.DirectionType = Nothing) As Boolean
    ' The different rules are the following:
    ' If the new range is not located in the same sheet as the original, then offer to remove the input from the original sheet.

    ' If the original input was defined in one column, being y, then the new range must also start at column Y.
    ' The length doesn't matter

    ' If the original input was defined in one row, being x, then the new row must also start at row X.
    ' The number of row (width) doesn't matter.

    ' If the original was defined in a 2 dimentional matrix (more rows AND more columns), then the new range must also start at the same x and/or y address
    ' Nevertheless we will only offer to remove the characteristic defined in the original range.

    'Find the char 
    Dim mIsOk As Boolean = False
    Dim mRange As Excel.Range
    ' Nothing as the direction is the enum's zero value, so a direction whose value is zero is
    ' treated as not given.
    Dim mRangeName As String = (New CSapRangeName(aInputCharId, aMatrixHeader.SheetCodeName, aMatrixHeader.MatrixName)).BuildName()

    mRange = Globals.ThisWorkbook.GetReferencedRange(mRangeName)

    ' A characteristic without a range yet is accepted without asking.
    If mRange Is Nothing Then
      ' Not defined for this char Id.
      ' OK
      mIsOk = True

    Else
      'Check worksheet
      If Equals(mRange.Worksheet, aNewRange.Worksheet) Then
        'Check the direction
        If aDirection <> Nothing Then
          'Check the possible range direction
          If mRange.Rows.Count() >= 1 AndAlso mRange.Columns.Count = 1 Then
            ' With a direction given, an existing single column accepts a new range starting in
            ' the same column for Horizontal or Multi. An existing single row needs the same row
            ' for Vertical or Multi. A single cell is tested as both.
            If (aDirection = SAPConsBase.DirectionType.Horizontal Or aDirection = SAPConsBase.DirectionType.Multi) AndAlso mRange.Column = aNewRange.Column Then
              mIsOk = True
              GoTo Message
            End If
          End If

          If mRange.Columns.Count() >= 1 AndAlso mRange.Rows.Count = 1 Then
            If (aDirection = SAPConsBase.DirectionType.Vertical Or aDirection = SAPConsBase.DirectionType.Multi) AndAlso mRange.Row = aNewRange.Row Then
              mIsOk = True
            Else
              GoTo Message
            End If
          End If

        Else

          ' Define firs the direction.
          If mRange.Rows.Count() >= 1 AndAlso mRange.Columns.Count() = 1 AndAlso aNewRange.Rows.Count() >= 1 AndAlso aNewRange.Columns.Count() = 1 AndAlso mRange.Column = aNewRange.Column Then
            ' Without a direction, both ranges must be single columns in the same column or single
            ' rows in the same row.
            mIsOk = True
          ElseIf mRange.Columns.Count() >= 1 AndAlso mRange.Rows.Count() = 1 AndAlso aNewRange.Columns.Count() >= 1 AndAlso aNewRange.Rows.Count() = 1 AndAlso mRange.Row = aNewRange.Row Then
            mIsOk = True
          Else
            GoTo Message
          End If

        End If
      End If

    End If

Message:
    ' A range on another sheet or in the wrong position is still accepted if the user answers Yes.
    If mIsOk = False Then

      If MessageBox.Show(String.Concat(R3Message("OR1", aInputCharId), " ", R3Text("OR2"), " ",
                                       R3Text("OR3"), Environment.NewLine, Environment.NewLine,
                                       R3Text("CN?")),
                         R3Text("SAX"), MessageBoxButtons.YesNo, MessageBoxIcon.Question) = DialogResult.Yes Then
        mIsOk = True
      End If
    End If
    Return mIsOk


  End Function

  ''' <summary>
  ''' Checks if the cell on the right or bottom side has a acceptable Char Id
  ''' </summary>
  ''' <param name="aCell">Cell</param>
  ''' <param name="aDirection">Define the passed cell to the text position</param>
  ''' <returns>True if text has a Char ID</returns>
  Public Shared Function IsTextCell(ByVal aCell As Excel.Range,
                                    ByVal aDirection As SAPConsBase.DirectionType,
                                    Optional ByVal aOrIsEmpty As Boolean = False) As Boolean
    Dim mTextCell As Excel.Range = Nothing
    Dim mCellFormulaString As String = String.Empty
    Dim mTextCellFormulaString As String = String.Empty
    Dim mTextCellFormula As CSapCellFormula = Nothing
    Dim mCellCharId As String = String.Empty

    'Get Text cell
    If aDirection = SAPConsBase.DirectionType.Horizontal Then
      mTextCell = aCell.Offset(0, 1)
    Else
      mTextCell = aCell.Offset(1, 0)
    End If

    mTextCellFormulaString = CStr(mTextCell.Formula)

    ' An empty text cell is accepted only when aOrIsEmpty is set.
    If mTextCellFormulaString = String.Empty Then
      If aOrIsEmpty Then
        Return True
      Else
        Return False
      End If
    End If

    'Check text formula
    If CSapCellFormula.IsValidFormula(mTextCellFormulaString) Then

      'Parse formual
      mTextCellFormula = CSapCellFormula.ParseFormula(mTextCellFormulaString)

      'Check if related as value cell to this text cell
      If String.Compare(mTextCellFormula.Reference, aCell.Address(False, False), StringComparison.InvariantCulture) <> 0 Then
        'Text cell has no relation to this value cell
        Return False
      End If

    Else
      Return False
    End If

    mCellFormulaString = CStr(aCell.Formula)

    If CSapCellFormula.IsValidFormula(mCellFormulaString) Then
      mCellCharId = CSapCellFormula.ParseFormula(mCellFormulaString).CharId
    Else
      Dim mSheetName As String = String.Empty
      Dim mMatrixName As String = String.Empty
      Dim mShizophrenia As String = String.Empty

      'Find the char
      FindUsage(aCell, mCellCharId, mSheetName, mMatrixName, mShizophrenia)

      ' A value cell with no char id accepts any referencing text formula.
      If mCellCharId = String.Empty Then
        'Cell has no char id
        Return True
      End If
    End If

    'Validate range formula
    If mTextCellFormula IsNot Nothing AndAlso _
      mTextCellFormula.CharId <> mCellCharId Then
      Return False
    End If

    'Check Char ID
    Return True
  End Function


  ''' <summary>
  ''' Adds cell dependants to given range
  ''' </summary>
  ''' <param name="aRange">Range</param>
  ''' <returns>Range with text cells</returns>
  Public Shared Function IncludeTextToRange(ByVal aRange As Excel.Range) As Excel.Range
    Dim mResultRange As Excel.Range = Nothing

    ' Dependents throws a COMException when a cell has no dependents; such a cell adds no text
    ' cells. Only dependents whose SAP formula references the value cell are added.
    For Each mValueCell As Excel.Range In aRange.Cells
      Try
        'Loop through all text cells
        For Each mTextCell As Excel.Range In mValueCell.Dependents
          If CSapCellFormula.IsValidFormula(mTextCell.Formula) AndAlso
            String.Compare(CSapCellFormula.ParseFormula(mTextCell.Formula).Reference, mValueCell.Address(False, False), StringComparison.InvariantCulture) = 0 Then
            mResultRange = Globals.ThisWorkbook.RangeUnion(mResultRange, mTextCell)

          End If
        Next

        'If no text found
      Catch mException As System.Runtime.InteropServices.COMException

      End Try
    Next

    'Return the full area
    Return Globals.ThisWorkbook.RangeUnion(mResultRange, aRange)
  End Function

  ''' <summary>
  ''' Change text type of the cell near aCell
  ''' </summary>
  ''' <param name="aCell">Value cell</param>
  ''' <param name="aVertical">Vertical, the meaning the cell near aCell will be change</param>
  ''' <param name="aTextType">Text type</param>
  ''' <remarks>aCell is always a value cell.</remarks>
  Private Shared Sub ChangeTextType(ByVal aCell As Excel.Range, ByVal aVertical As Boolean, ByVal aTextType As SAPConsBase.TextType)
    Dim mTextCell As Excel.Range = Nothing
    Dim mCellFormulaString As String = String.Empty
    Dim mTextCellFormulaString As String = String.Empty
    Dim mTextCellFormula As CSapCellFormula = Nothing
    Dim mCellFormula As CSapCellFormula = Nothing
    Dim mCellCharId As String = String.Empty

    'Get Text cell
    If aVertical Then
      ' aVertical True means the text cell is to the right, matching mIsHorizontal in FormatCell.
      mTextCell = aCell.Offset(0, 1)
    Else
      mTextCell = aCell.Offset(1, 0)
    End If

    mTextCellFormulaString = CStr(mTextCell.Formula)

    'If a text exists
    If mTextCellFormulaString <> String.Empty AndAlso
       CSapCellFormula.IsValidFormula(mTextCellFormulaString) Then

      'Parse formula
      mTextCellFormula = CSapCellFormula.ParseFormula(mTextCellFormulaString)
    End If

    mCellFormulaString = CStr(aCell.Formula)

    If CSapCellFormula.IsValidFormula(mCellFormulaString) Then
      mCellFormula = CSapCellFormula.ParseFormula(mCellFormulaString)
      mCellCharId = mCellFormula.CharId
    End If

    'This should never happen;
    If aTextType = SAPConsBase.TextType.Notext Then
      mTextCell.ClearContents()
      mTextCell.ClearFormats()
      Exit Sub
    End If

    'Check reference
    If mTextCellFormula Is Nothing Then
      ' Without an existing text formula, the value cell's formula is used, or a new one with the
      ' char id. An existing text formula keeps its reference.
      If mCellFormula Is Nothing Then
        'If not set a new one
        mTextCellFormula = New CSapCellFormula

        'Set char id
        mTextCellFormula.CharId = mCellCharId
      Else
        mTextCellFormula = mCellFormula
      End If

      'Set reference
      mTextCellFormula.Reference = aCell.Address(False, False)
    End If

    'Set text type
    mTextCellFormula.TextType = aTextType

    'Get new formula
    Dim mNewFormula As String = mTextCellFormula.BuildFormula()
    mTextCell.Formula = mNewFormula
  End Sub

  ''' <summary>
  ''' Removes the named SAP range and clears its cells if the range is not shared
  ''' </summary>
  Public Shared Sub TryRemoveSAPRange(ByVal aExcelNameStr As String)
    ' An empty name is ignored.
    If Not String.IsNullOrEmpty(aExcelNameStr) Then

      Dim mName As Excel.Name = Globals.ThisWorkbook.TryGetExcelName(aExcelNameStr)
      If mName IsNot Nothing Then

        'Delete range content if no other name uses it
        If Not Globals.ThisWorkbook.IsRangeShared(aExcelNameStr) Then
          ' The cell content is cleared only when no other name uses the range; the name itself is
          ' always deleted once found.
          DeleteRange(mName.RefersToRange)
        End If

        mName.Delete()

      End If
    End If

  End Sub

  ''' <summary>
  ''' Deletes excel range
  ''' </summary>
  ''' <param name="aRangeOld">Range to be removed</param>
  ''' <param name="aRangeNew">New range whose content is kept</param>
  Private Shared Sub DeleteRange(ByVal aRangeOld As Excel.Range, _
                                 Optional ByVal aRangeNew As Excel.Range = Nothing, _
                                 Optional ByVal aKeepContent As Boolean = False)
    Dim mAdjustedRange As Excel.Range = Nothing
    'Update Range

    'Remove all dropdown validations
    aRangeOld.Validation.Delete()

    'Check if objects referenced here
    Dim mObjIdList As IEnumerable(Of Integer) = GetObjIdsFromRange(aRangeOld)

    ' Structures referenced by the old cells are deleted before the cells are cleared.
    If mObjIdList.Count > 0 Then
      'Ask if the array formula should also be deleted
      StructureHelper.DeleteObjects(mObjIdList, True)

      Dim mEntireRange As Excel.Range = Nothing
      ' A multi-row range affects its entire rows and a single-row range its entire columns; a
      ' single cell affects neither.
      If aRangeOld.Rows.Count > 1 Then
        mEntireRange = aRangeOld.EntireRow
      ElseIf aRangeOld.Columns.Count > 1 Then
        mEntireRange = aRangeOld.EntireColumn
      End If

      If mEntireRange IsNot Nothing Then
        Dim mUngroupOK As Boolean = False


        'Nov 25, 2018: Remove all outlines till everything is ungrouped.
        Try

          ' Ungroup removes one outline level per call and throws once nothing is left to ungroup.
          ' The loop is capped at nine calls, and the exception ends it early. mUngroupOK is True
          ' if at least one call succeeded.
          For mUngroupCount As Integer = 0 To 8 'Limit of nested groups
            mEntireRange.Ungroup()
            mUngroupOK = True
          Next
        Catch ex As Exception

        End Try

        'Ungroup did work on nested outlines. Delete the outlines:
        If mUngroupOK Then
          ' This clears formats on the entire rows or columns, not just the old range, so the
          ' styling of neighbouring cells in those rows or columns is lost too.
          mEntireRange.ClearFormats()

        End If
      End If

    End If

    ' The text cells that depend on the old cells are cleared together with them.
    mAdjustedRange = IncludeTextToRange(aRangeOld)

    'Clear the formats for a new format
    mAdjustedRange.ClearFormats()

    'Remove outlines cool!
    mAdjustedRange.ClearOutline()

    'If keep content do NOT delete
    If Not (aKeepContent) Then
      'If new range is defined start removing content after new range
      If aRangeNew IsNot Nothing Then
        ' The new range is subtracted so its cells keep their content. Example: old B2:B10 with
        ' text cells C2:C10, new B2:B5. Then B6:B10 and all of C2:C10 are cleared, because the
        ' text cells are outside aRangeNew.
        mAdjustedRange = Globals.ThisWorkbook.RangeSubtract(mAdjustedRange, aRangeNew)
      End If

      'If a range exists delete content
      If mAdjustedRange IsNot Nothing Then
        mAdjustedRange.ClearContents()
      End If
    End If
  End Sub

  ''' <summary>
  ''' Returns all dependant Char Id
  ''' </summary>
  ''' <param name="aMatrixHeader">SAP Matrix</param>
  ''' <param name="aCharId">Char Id</param>
  ''' <param name="aUsageType">Selected usage aspect</param>
  ''' <param name="aCell">Current cell</param>
  ''' <param name="aCompoundList">Compound list entry</param>
  ''' <returns>True if the value or all dependant cells</returns>
  Private Shared Function GetCompound(ByVal aMatrixHeader As CMatrixHeader, _
                                      ByVal aCharId As String, _
                                      ByVal aUsageType As SAPConsBase.UsageType, _
                                      ByVal aCell As Excel.Range, _
                                      ByVal aCompoundList As List(Of SAPConsBase.CCharIdValueId)) As Boolean
    '1 to many result

    'Return parent info for every child
    Dim mDependantCharIds As IEnumerable(Of String) = Globals.ThisWorkbook.SAPConnection.DependantChar(aMatrixHeader.AspectId, aCharId, aUsageType)
    Dim mDependantCharId As String
    For Each mDependantCharId In mDependantCharIds
      'Get parent value
      Dim mCharacteristic As CCharacteristic = aMatrixHeader.Characteristics.Single( _
                                   Function(p As CCharacteristic) (String.Compare(p.CharId, mDependantCharId, StringComparison.InvariantCulture) = 0))

      Dim mNewCompoundEntry As New SAPConsBase.CCharIdValueId

      'Fill char id and value
      mNewCompoundEntry.CharId = mDependantCharId
      ' Value holds either a range name, as set by CreateRange, or a literal value id.
      mNewCompoundEntry.ValueId = mCharacteristic.Value

      ' A referenced range is resolved only when it is a single cell; a multi-cell range yields an
      ' empty value. A literal with a leading apostrophe loses it, so "'0010" becomes "0010".
      If Not String.IsNullOrEmpty(mNewCompoundEntry.ValueId) Then
        'Range so extract valueid
        If Globals.ThisWorkbook.IsRangeReferenced(mNewCompoundEntry.ValueId) Then
          'Only get the value if specified with a single cell
          If Globals.ThisWorkbook.GetAppRange(mNewCompoundEntry.ValueId).Cells.Count = 1 Then
            Dim mVector As New SAPConsBase.CVector

            CSapCellFormula.ResolveValue(Globals.ThisWorkbook.GetAppRange(mNewCompoundEntry.ValueId), mVector)

            'Set the Valueid
            mNewCompoundEntry.ValueId = mVector.ValueId
          Else
            mNewCompoundEntry.ValueId = String.Empty
          End If

          'Check leading '
        ElseIf mNewCompoundEntry.ValueId.StartsWith("'", StringComparison.InvariantCulture) Then
          mNewCompoundEntry.ValueId = mNewCompoundEntry.ValueId.Substring(1)

        End If
      End If

      'Check if empty and the parent is aValueId related to a row
      If String.IsNullOrEmpty(mNewCompoundEntry.ValueId) Then

        ' When no value is found, the value cell's own compound is searched for this dependant
        ' char id.
        Dim mCellFormulaString As String = CStr(aCell.Formula)

        'Check for a formula
        If Not String.IsNullOrEmpty(mCellFormulaString) AndAlso mCellFormulaString.StartsWith("=", StringComparison.InvariantCulture) AndAlso CSapCellFormula.IsValidFormula(mCellFormulaString) Then
          Dim mMainFormula As CSapCellFormula = CSapCellFormula.ParseFormula(mCellFormulaString)
          If Not mMainFormula Is Nothing AndAlso Not String.IsNullOrEmpty(mMainFormula.CompoundChar) Then
            Dim mReferencedCharIds As String() = mMainFormula.CompCharId.Split("@"c)
            Dim mReferencedValueIds As String() = mMainFormula.CompoundChar.Split("@"c)
            For mRefCounter As Integer = 0 To mReferencedCharIds.Length - 1
              If String.Compare(mReferencedCharIds(mRefCounter), mNewCompoundEntry.CharId, StringComparison.InvariantCulture) = 0 Then
                mNewCompoundEntry.ValueId = mReferencedValueIds(mRefCounter)
                Exit For
              End If
            Next
          End If
        End If
      End If

      ' The first dependant without a value returns False; entries already added stay in
      ' aCompoundList. With no dependants the result is True and the list is empty.
      If Not String.IsNullOrEmpty(mNewCompoundEntry.ValueId) Then
        'The entry has a VALUE ID is valid
        aCompoundList.Add(mNewCompoundEntry)
      Else
        'No value found
        Return False
      End If
    Next

    Return True
  End Function

  ''' <summary>
  ''' Builds compound char
  ''' </summary>
  ''' <param name="aCompoundList">Compound char as string</param>
  ''' <returns>Returns flat compond char</returns>
  Private Shared Function GetCompoundChar(ByVal aCompoundList As List(Of SAPConsBase.CCharIdValueId)) As String
    If aCompoundList Is Nothing Then
      Return String.Empty
    Else
      Dim mCompoundChar As New Text.StringBuilder()

      ' Entries with an empty CharId are skipped here and in GetCompCharId, which keeps the two
      ' strings aligned. Example: (A,10),(B,20) gives "10@20" here and "A@B" there.
      For Each mCompoundEntry As SAPConsBase.CCharIdValueId In aCompoundList
        If Not String.IsNullOrEmpty(mCompoundEntry.CharId) Then
          If mCompoundChar.Length > 0 Then
            mCompoundChar.Append("@"c)
          End If
          mCompoundChar.Append(mCompoundEntry.ValueId)
        End If
      Next

      Return mCompoundChar.ToString()
    End If
  End Function

  ''' <summary>
  ''' Builds comp char from given comp list
  ''' </summary>
  ''' <param name="aCompoundList">List of comp chars</param>
  ''' <returns>As string</returns>
  Private Shared Function GetCompCharId(ByVal aCompoundList As List(Of SAPConsBase.CCharIdValueId)) As String
    If aCompoundList Is Nothing Then
      Return String.Empty

    Else
      Dim mReferencedChars As New Text.StringBuilder()

      For Each mRefCharId As SAPConsBase.CCharIdValueId In aCompoundList
        If Not String.IsNullOrEmpty(mRefCharId.CharId) Then
          If mReferencedChars.Length > 0 Then
            mReferencedChars.Append("@"c)
          End If
          mReferencedChars.Append(mRefCharId.CharId)
        End If
      Next

      Return mReferencedChars.ToString()
    End If
  End Function

  ''' <summary>
  ''' Returns applicaiton mode for passed formula
  ''' </summary>
  ''' <param name="aCell">Excel cell</param>
  Private Shared Function GetUsage(ByVal aCell As Excel.Range) As SAPConsBase.UsageType
    Dim mCellFormula As CSapCellFormula = Nothing

    ' Anything that is not an SAP formula counts as a value set, and a set flag wins over a
    ' hierarchy id.
    If CSapCellFormula.IsValidFormula(aCell.Formula) Then
      mCellFormula = CSapCellFormula.ParseFormula(CType(aCell.Formula, String))

      If mCellFormula.IsSet Then
        Return SAPConsBase.UsageType.Set
      ElseIf Not String.IsNullOrEmpty(mCellFormula.HierId) Then
        Return SAPConsBase.UsageType.Hierarchy
      Else
        Return SAPConsBase.UsageType.ValueSet
      End If
    Else
      Return SAPConsBase.UsageType.ValueSet
    End If
  End Function

#End Region

End Class
