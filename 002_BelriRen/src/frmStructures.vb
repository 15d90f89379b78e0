' Shows the saved structures of one matrix as a dialog inside Excel, grouped by characteristic in
' an upper grid, with a lower grid of the details that belong to the selected characteristics.
' Initialize must run first: it clones the workbook's structures for the matrix, groups their
' details into CStructureChar entries and binds both grids. Selecting detail rows selects the
' matching objects in the sheet and loads their options into the check boxes and radio buttons.
' Option edits, value changes and queued deletions stay on the copies until OK copies the options
' back, asks for confirmation and then deletes and updates.
Imports SAPConsBase
Imports SAPConsBase.Logging
Imports SAPConsBase.Configuration
Imports SAPConsR3
Imports Excel = Microsoft.Office.Interop.Excel
Imports BelriRen.StructureHelper

Friend Class frmStructures

    ''' <summary>
    ''' One logger shared by all instances; handlers log under their own names and do not rethrow.
    ''' </summary>
    Private Shared ReadOnly m_Log As ILog = CLogManager.GetLogger(GetType(frmStructures))

    Public Sub New()
        MyBase.New()

        'This call is required by the Windows Form Designer.
        Me.m_IsInitializing = True
        InitializeComponent()
        Me.m_IsInitializing = False

        'Hook Excel Window      
        m_OriginalParenthWnd = Utils.FocusChild(Me.Handle)

        Utils.SetFontSettings(Me)

        Me.Icon = ToIcon(Globals.Ribbons.SAPRibbon.ImgListMagenta.Images("XLS"))

        'formTitle
        Me.Text = R3Text("OBJ")
        AccessibleName = Me.Text
        btnCancel.Text = R3Text("CLS")
        OKButton.Text = R3Text("APL")

        tsbRefresh.Text = R3Text("REF")
        tsbChange.Text = R3Text("EDT")
        tsbDelete.Text = R3Text("DEL")

        frmOptions.Text = R3Text("STN")

        ToolTip1.SetToolTip(Me.gridStructureDetail, R3Text("969"))
        ToolTip1.SetToolTip(Me.gridStructureChar, R3Text("970"))
        ToolTip1.SetToolTip(Me.btnCancel, R3Text("901"))
        ToolTip1.SetToolTip(Me.OKButton, R3Text("900"))

        chkDynamic.Text = R3Text("DYN")
        ToolTip1.SetToolTip(Me.chkDynamic, R3Text(Nothing, "9W0", "9W1", "9W2", "9W3", "9W4", "9W5"))
        chkColor.Text = R3Text("COL")
        ToolTip1.SetToolTip(Me.chkColor, R3Text("919"))

        optHeader.Text = R3Text("DYH")
        ToolTip1.SetToolTip(Me.optHeader, R3Text("9WA") & " " & R3Text("9WB"))

        optMatrix.Text = R3Text("DYM")
        ToolTip1.SetToolTip(Me.optMatrix, R3Text(Nothing, "9WD", "9WE", "9WF"))

        optRow.Text = R3Text("DYA")
        ToolTip1.SetToolTip(Me.optRow, R3Text("9WH") & " " & R3Text("9WI"))
    End Sub

    Private Sub frmSelectObject_FormClosing(ByVal eventSender As Object, ByVal eventArgs As FormClosingEventArgs) Handles Me.FormClosing
        Try
            'UnHook Excel window
            FocusParent(Me.Handle, m_OriginalParenthWnd)
        Catch ex As Exception
            m_Log.Error("frmSelectObject_FormClosing", ex)
        End Try
    End Sub

    ''' <summary>
    ''' ReadOnly in VB still allows assignment inside Sub New, which is where both of these fields
    ''' get their values.
    ''' </summary>
    Private ReadOnly m_IsInitializing As Boolean
    Private ReadOnly m_OriginalParenthWnd As Integer

    ''' <summary>
    ''' Both lists hold the same CStructureDetail objects: the detail list is rebuilt from the
    ''' StructureDetailList of whichever characteristics are selected. Removing an item from it does
    ''' not remove the item from its characteristic.
    ''' </summary>
    Private ReadOnly m_StructureCharCollection As New System.ComponentModel.BindingList(Of CStructureChar)
    Private ReadOnly m_StructureDetailCollection As New System.ComponentModel.BindingList(Of CStructureDetail)

    ''' <summary>
    ''' Set by Initialize and used by every later handler, so a handler that runs before Initialize
    ''' has no matrix to work with.
    ''' </summary>
    Private m_MatrixHeader As CMatrixHeader
    ''' <summary>
    ''' Object ids queued by the delete button; nothing is deleted until OK is confirmed with Yes.
    ''' </summary>
    Private ReadOnly m_DelObjIds As New List(Of Integer)

    ''' <summary>
    ''' One row of the upper grid: a characteristic id plus all details, across structures, that
    ''' share that id.
    ''' </summary>
    Public Class CStructureChar
        Public Sub New(ByVal aCharId As String, ByVal aCharName As String)
            m_CharId = aCharId
            m_CharName = aCharName
        End Sub

        Private ReadOnly m_CharId As String

        Public ReadOnly Property CharId() As String
            Get
                Return m_CharId
            End Get
        End Property

        Private ReadOnly m_CharName As String


        ''' <summary>
        ''' Falls back to the id when the name is Nothing or empty, so the grid never shows a blank
        ''' name.
        ''' </summary>
        Public ReadOnly Property CharName() As String
            Get
                If Not String.IsNullOrEmpty(m_CharName) Then
                    Return m_CharName
                Else
                    Return m_CharId
                End If
            End Get
        End Property

        Public ReadOnly StructureDetailList As New List(Of CStructureDetail)

    End Class

    Public Enum ModeType
        DeleteObject
        RefeshObject
        JoinObject
        EditObject
        SeperateObject
    End Enum

    Friend Function Initialize(ByVal aMatrixHeader As CMatrixHeader, Optional ByVal aSelection As Excel.Range = Nothing) As Boolean
        Try
            If aMatrixHeader Is Nothing Then
                Throw New ArgumentNullException("aMatrixHeader", "Argument aMatrixHeader is nothing")
            End If

            ' When the workbook structure is protected, editing, deleting and the option panel are
            ' all disabled, but the grids can still be viewed and refreshed.
            tsbDelete.Enabled = Not Globals.ThisWorkbook.ProtectStructure
            tsbChange.Enabled = Not Globals.ThisWorkbook.ProtectStructure
            frmOptions.Enabled = Not Globals.ThisWorkbook.ProtectStructure
            m_MatrixHeader = aMatrixHeader
            m_StructureCharCollection.Clear()
            m_StructureDetailCollection.Clear()

            Globals.ThisWorkbook.MatrixStructureInvalidate()

            Dim [structure] As CStructure
            Dim objectTitle As String
            Dim charDef As CStructureChar
            Dim objectIds As IEnumerable(Of Integer) = Nothing

            ' Without a selection, objectIds stays Nothing and the first characteristic is shown
            ' with no preset position.
            If Not aSelection Is Nothing Then
                objectIds = CSapRange.GetObjIdsFromRange(aSelection)
            End If

            Dim gridCharIndex As Integer = -1
            Dim gridDetailsIndex As Integer = -1

            For Each copyStructure In Globals.ThisWorkbook.Structures.GetStructuresForMatrix(m_MatrixHeader)
                ' Editing works on the clone, so the workbook's own structure stays unchanged
                ' until OK copies or updates it.
                [structure] = copyStructure.Clone  'We allow changes on copy only
                Dim charId As String = [structure].GetCharId
                objectTitle = [structure].GetObjTitle()
                ' Groups structures by characteristic id with a case-sensitive compare; the first
                ' structure for an id supplies the display title.
                charDef = m_StructureCharCollection.FirstOrDefault(Function(p) String.Compare(p.CharId, charId, StringComparison.InvariantCulture) = 0)

                If charDef Is Nothing Then
                    charDef = New CStructureChar(charId, objectTitle)
                    m_StructureCharCollection.Add(charDef)
                End If

                For Each structureDetail In [structure].GetStructureDetails()
                    charDef.StructureDetailList.Add(structureDetail)
                Next

                ' Only the first structure whose object id lies in the Excel selection fixes the
                ' start position. gridDetailsIndex is the last detail it added: if its
                ' characteristic already held 2 details and this structure adds 1, the count is 3
                ' and the index is 2.
                If gridCharIndex = -1 AndAlso objectIds IsNot Nothing AndAlso objectIds.Contains(copyStructure.ObjectID) Then
                    gridCharIndex = m_StructureCharCollection.IndexOf(charDef)
                    gridDetailsIndex = charDef.StructureDetailList.Count - 1
                End If
            Next
            ' If the matrix has no structures, a message is shown and False is returned so the
            ' caller can skip showing the form.
            If m_StructureCharCollection.Count = 0 Then
                MessageBox.Show(R3Message("NOB", m_MatrixHeader.MatrixName), R3Text("SAX"), MessageBoxButtons.OK, MessageBoxIcon.Exclamation)
                Return False
            End If

            If gridCharIndex > -1 Then
                For Each detail In m_StructureCharCollection(gridCharIndex).StructureDetailList
                    m_StructureDetailCollection.Add(detail)
                Next
            Else
                For Each detail In m_StructureCharCollection.First().StructureDetailList
                    m_StructureDetailCollection.Add(detail)
                Next
            End If

            With Me.StructureCharBindingSource
                .DataSource = m_StructureCharCollection
            End With

            With Me.StructureDetailBindingSource
                .DataSource = m_StructureDetailCollection
            End With

            ' Positions are set after binding, so the grids open on the characteristic and detail
            ' of the selected object.
            If gridCharIndex > -1 Then
                Me.StructureCharBindingSource.Position = gridCharIndex
            End If
            If gridDetailsIndex > -1 Then
                Me.StructureDetailBindingSource.Position = gridDetailsIndex
            End If

            Return True
        Catch
            Me.Close()
            Throw
        End Try

    End Function

    Private Sub CancelButton_Click(ByVal eventSender As Object, ByVal eventArgs As EventArgs) Handles btnCancel.Click
        ' Hide before Close makes the dialog vanish at once; OK also closes through this button.
        Hide()
        Close()
    End Sub

    Private Sub OKButton_Click(ByVal eventSender As Object, ByVal eventArgs As EventArgs) Handles OKButton.Click
        Dim dataChanged As Boolean = False
        Dim retVal As DialogResult = DialogResult.No
        Dim [structure] As CStructure

        Dim appCursor As Excel.XlMousePointer = Globals.ThisWorkbook.AppCursor
        Globals.ThisWorkbook.AppCursor = Excel.XlMousePointer.xlWait

        Try
            ' A queued deletion alone counts as a change, so the scan of the details is skipped.
            If m_DelObjIds.Count > 0 Then
                dataChanged = True
            Else
                ' Stops at the first detail whose structure reports a changed value; only this
                ' flag decides whether the confirmation prompt appears.
                For Each detailsDefinition As CStructureChar In m_StructureCharCollection
                    For Each structureDetail In detailsDefinition.StructureDetailList
                        If structureDetail.Structure.HasValueChanged Then
                            dataChanged = True
                            Exit For
                        End If
                    Next
                    If dataChanged Then Exit For
                Next
            End If

            ' The options (colour, dynamic, delete mode) are copied back to the workbook's
            ' structures by object id whether or not anything else changed and before the prompt,
            ' so they are kept even when the user answers No or Cancel.
            For Each detailsDefinition As CStructureChar In m_StructureCharCollection
                For Each structureDetail As CStructureDetail In detailsDefinition.StructureDetailList
                    [structure] = Nothing
                    If Globals.ThisWorkbook.Structures.TryGetStructure(structureDetail.Structure.ObjectID, [structure]) Then
                        [structure].HasColor = structureDetail.Structure.HasColor
                        [structure].IsDynamic = structureDetail.Structure.IsDynamic
                        [structure].DeleteMode = structureDetail.Structure.DeleteMode
                    End If
                Next
            Next

            If dataChanged Then
                ' retVal starts as No, so when nothing changed the prompt is skipped and the form
                ' still closes below.
                retVal = MessageBox.Show(R3Text("OBA"), R3Text("APC"), MessageBoxButtons.YesNoCancel, MessageBoxIcon.Question)

                If retVal = DialogResult.Yes Then
                    ' Deletions run before updates. Details of deleted objects were already
                    ' removed from the lists, so the loop below does not update them.
                    If m_DelObjIds.Count > 0 Then
                        DeleteObjects(m_DelObjIds)
                    End If

                    For Each detailsDefinition As CStructureChar In m_StructureCharCollection
                        For Each structureDetail In detailsDefinition.StructureDetailList
                            If structureDetail.Structure.HasValueChanged Then
                                ' Only details with a changed value are written back to the
                                ' workbook and then refreshed; unchanged ones are left alone.
                                Globals.ThisWorkbook.Structures.UpdateStructure(structureDetail.Structure)
                                structureDetail.Structure.Refresh()
                            End If
                        Next
                    Next
                End If
            End If
        Finally
            ' Runs even if a deletion or update throws, so the ribbon and the saved cursor are
            ' always restored.
            Globals.ThisWorkbook.UpdateRibbon()
            Globals.ThisWorkbook.AppCursor = appCursor
        End Try

        ' Cancel keeps the dialog open with its pending edits; Yes or No closes it.
        If retVal <> DialogResult.Cancel Then
            btnCancel.PerformClick()
        End If
    End Sub

    ''' <summary>
    ''' The selection handlers are attached only on Load, so selection changes raised before Load do
    ''' not reach them. The explicit call then syncs the options and the sheet selection once for
    ''' the row that starts out selected.
    ''' </summary>
    Private Sub AddHandlers(ByVal sender As Object, ByVal e As EventArgs) Handles MyBase.Load
        AddHandler Me.gridStructureChar.SelectionChanged, AddressOf gridStructureChar_SelectionChanged

        AddHandler Me.gridStructureDetail.SelectionChanged, AddressOf gridStructureDetail_SelectionChanged

        gridStructureDetail_SelectionChanged(sender, e)
    End Sub

    Private Sub gridStructureChar_SelectionChanged(ByVal sender As Object, ByVal e As EventArgs)
        ' The detail handler is detached while the list is cleared and refilled, so each row
        ' change does not select objects in the sheet; it is reattached and called once at the
        ' end.
        RemoveHandler Me.gridStructureDetail.SelectionChanged, AddressOf gridStructureDetail_SelectionChanged
        m_StructureDetailCollection.Clear()
        Dim charDefinition As CStructureChar
        ' With several characteristics selected, their details are shown together in selection
        ' order.
        For Each charRow As DataGridViewRow In Me.gridStructureChar.SelectedRows
            charDefinition = CType(charRow.DataBoundItem, CStructureChar)
            For Each detail In charDefinition.StructureDetailList
                m_StructureDetailCollection.Add(detail)
            Next
        Next
        AddHandler Me.gridStructureDetail.SelectionChanged, AddressOf gridStructureDetail_SelectionChanged
        gridStructureDetail_SelectionChanged(sender, e)
    End Sub

    Private Sub gridStructureDetail_SelectionChanged(ByVal sender As Object, ByVal e As EventArgs)
        Dim appCursor As Excel.XlMousePointer = Globals.ThisWorkbook.AppCursor
        Globals.ThisWorkbook.AppCursor = Excel.XlMousePointer.xlWait
        Try
            Dim selObjectIDs As New List(Of Integer)

            ' Every selected detail row adds its object id, and the objects are then selected in
            ' the sheet together.
            For Each detailRow As DataGridViewRow In Me.gridStructureDetail.SelectedRows
                Dim structureDetail = CType(detailRow.DataBoundItem, CStructureDetail)
                selObjectIDs.Add(structureDetail.Structure.ObjectID)
            Next

            ' Options are loaded only for a single row. Setting the controls raises their change
            ' handlers, which write the same values back to the current detail.
            If Me.gridStructureDetail.SelectedRows.Count = 1 Then
                Dim structureDetail As CStructureDetail = CType(gridStructureDetail.SelectedRows.Item(0).DataBoundItem, CStructureDetail)
                chkDynamic.Checked = structureDetail.Structure.IsDynamic
                chkColor.Checked = structureDetail.Structure.HasColor

                Select Case structureDetail.Structure.DeleteMode
                    Case ObjectDeleteType.Structure : optHeader.Checked = True
                    Case ObjectDeleteType.Matrix : optMatrix.Checked = True
                    Case ObjectDeleteType.Line : optRow.Checked = True
                End Select

                TableLayoutPanelOptions.Enabled = True
                ' The group of options is editable only while the structure has an unsaved value
                ' change.
                TableLayoutPanelGroup.Enabled = structureDetail.Structure.HasValueChanged
            Else
                ' With zero or several rows selected, the options panel is disabled because the
                ' rows could hold different values.
                TableLayoutPanelOptions.Enabled = False
            End If

            ' An empty selection leaves the sheet selection as it was.
            If selObjectIDs.Count > 0 Then
                SelectObjects(selObjectIDs, m_MatrixHeader)
            End If
        Catch ex As Exception
            m_Log.Error("StructureDetailBindingSource_CurrentChanged", ex)
        Finally
            Globals.ThisWorkbook.AppCursor = appCursor
        End Try
    End Sub

    Private Sub tsbRefresh_Click(ByVal sender As Object, ByVal e As EventArgs) Handles tsbRefresh.Click
        Dim refreshObjectIds As New List(Of Integer)

        ' Before refreshing, the current options of each selected detail are copied to the
        ' workbook's structure, so the refresh uses them.
        For Each detailRow As DataGridViewRow In Me.gridStructureDetail.SelectedRows
            Dim structureDetail As CStructureDetail = CType(detailRow.DataBoundItem, CStructureDetail)
            refreshObjectIds.Add(structureDetail.Structure.ObjectID)

            Dim [structure] As CStructure = Nothing
            If Globals.ThisWorkbook.Structures.TryGetStructure(structureDetail.Structure.ObjectID, [structure]) Then
                [structure].HasColor = structureDetail.Structure.HasColor
                [structure].IsDynamic = structureDetail.Structure.IsDynamic
                [structure].DeleteMode = structureDetail.Structure.DeleteMode
            End If
        Next

        Dim appCursor As Excel.XlMousePointer = Globals.ThisWorkbook.AppCursor
        Globals.ThisWorkbook.AppCursor = Excel.XlMousePointer.xlWait
        Try
            RefreshObjects(refreshObjectIds, m_MatrixHeader)
        Finally
            Globals.ThisWorkbook.AppCursor = appCursor
        End Try

    End Sub

    Private Sub tsbChange_Click(ByVal sender As Object, ByVal e As EventArgs) Handles tsbChange.Click
        Try
            ' Works only on the current detail, even when several rows are selected.
            Dim structureDetail As CStructureDetail = CType(Me.StructureDetailBindingSource.Current, CStructureDetail)
            If structureDetail Is Nothing Then Exit Sub

            ' ShowF4 lets the user pick a new value into StructureValue; the display fields are
            ' then rebuilt from that value.
            structureDetail.Structure.ShowF4(m_MatrixHeader.AspectId, structureDetail.CharId, structureDetail.StructureValue)

            Select Case structureDetail.StructureValue.ObjectType
                Case ObjectType.Hierarchy
                    structureDetail.TypeName = R3Text("HIE")
                    structureDetail.ValueId = structureDetail.StructureValue.Value
                    structureDetail.Description = Globals.ThisWorkbook.LocalCache.GetText(structureDetail.CharId, structureDetail.StructureValue.Value, TextType.Medium)
                Case ObjectType.Attribute
                    structureDetail.TypeName = R3Text("SET")
                    structureDetail.ValueId = structureDetail.StructureValue.Value
                    structureDetail.Description = Globals.ThisWorkbook.LocalCache.GetText(structureDetail.CharId, structureDetail.StructureValue.Value, TextType.Medium)
                Case ObjectType.Node
                    structureDetail.TypeName = R3Text("NOD")
                    ' For a node, the sub value comes first and the value follows in parentheses,
                    ' so sub value N1 with value H1 shows as "N1 (H1)". The description is looked
                    ' up by the sub value, not by the value.
                    structureDetail.ValueId = String.Concat(structureDetail.StructureValue.SubValue, " (", structureDetail.StructureValue.Value, ")")
                    structureDetail.Description = Globals.ThisWorkbook.LocalCache.GetText(structureDetail.CharId, structureDetail.StructureValue.SubValue, TextType.Medium)
            End Select
            ' The grid's Value column shows the value id.
            structureDetail.Value = structureDetail.ValueId

            ' The grid is not told of these property changes on its own, so the current row is
            ' redrawn here.
            StructureDetailBindingSource.ResetCurrentItem()
            TableLayoutPanelGroup.Enabled = structureDetail.Structure.HasValueChanged
        Catch ex As Exception
            m_Log.Error("tsbChange_Click", ex)
            MessageBox.Show(ex.Message, R3Text("SAX"), MessageBoxButtons.OK, MessageBoxIcon.Error)
        End Try
    End Sub

    Private Sub tsbDelete_Click(ByVal sender As Object, ByVal e As EventArgs) Handles tsbDelete.Click
        ' Both a current detail and a current characteristic are needed. The detail is removed
        ' from the grid list and from its characteristic's own list.
        Dim structureDetail As CStructureDetail = CType(Me.StructureDetailBindingSource.Current, CStructureDetail)
        If structureDetail Is Nothing Then Exit Sub
        Dim selCharDef As CStructureChar = CType(Me.StructureCharBindingSource.Current, CStructureChar)
        If selCharDef Is Nothing Then Exit Sub

        ' Only the id is queued here; the objects are deleted by OK after confirmation.
        m_DelObjIds.Add(structureDetail.Structure.ObjectID)
        m_StructureDetailCollection.Remove(structureDetail)

        selCharDef.StructureDetailList.Remove(structureDetail)
        ' A characteristic left with no details drops out of the upper grid.
        If selCharDef.StructureDetailList.Count = 0 Then
            m_StructureCharCollection.Remove(selCharDef)
        End If
    End Sub

    ''' <summary>
    ''' One handler serves all three radio buttons. Switching also raises the event for the button
    ''' being cleared, but the If chain reads whichever button is checked, so both calls set the
    ''' same mode.
    ''' </summary>
    Private Sub optHeader_CheckedChanged(ByVal eventSender As Object, ByVal eventArgs As EventArgs) Handles optHeader.CheckedChanged, optMatrix.CheckedChanged, optRow.CheckedChanged
        If m_IsInitializing Then Exit Sub

        Try
            Dim structureDetail As CStructureDetail = CType(Me.StructureDetailBindingSource.Current, CStructureDetail)
            If structureDetail Is Nothing Then Exit Sub

            If optHeader.Checked Then
                structureDetail.Structure.DeleteMode = ObjectDeleteType.Structure
            ElseIf optMatrix.Checked Then
                structureDetail.Structure.DeleteMode = ObjectDeleteType.Matrix
            ElseIf optRow.Checked Then
                structureDetail.Structure.DeleteMode = ObjectDeleteType.Line
            End If
        Catch ex As Exception
            m_Log.Error("optHeader_CheckedChanged", ex)
            MessageBox.Show(ex.Message, R3Text("SAX"), MessageBoxButtons.OK, MessageBoxIcon.Error)
        End Try
    End Sub

    Private Sub chkDynamic_CheckStateChanged(ByVal eventSender As Object, ByVal eventArgs As EventArgs) Handles chkDynamic.CheckStateChanged
        If m_IsInitializing Then Exit Sub

        Try
            Dim structureDetail As CStructureDetail = CType(Me.StructureDetailBindingSource.Current, CStructureDetail)
            If structureDetail Is Nothing Then Exit Sub

            ' The change goes to the structure referenced by the current detail; the workbook sees
            ' it only after OK or Refresh copies it over.
            structureDetail.Structure.IsDynamic = chkDynamic.Checked

        Catch ex As Exception
            m_Log.Error("chkDynamic_CheckStateChanged", ex)
            MessageBox.Show(ex.Message, R3Text("SAX"), MessageBoxButtons.OK, MessageBoxIcon.Error)
        End Try
    End Sub

    Private Sub chkColor_CheckedChanged(ByVal sender As Object, ByVal e As System.EventArgs) Handles chkColor.CheckedChanged
        If m_IsInitializing Then Exit Sub

        Try
            Dim structureDetail As CStructureDetail = CType(Me.StructureDetailBindingSource.Current, CStructureDetail)
            If structureDetail Is Nothing Then Exit Sub

            ' Like the dynamic flag, colour is stored on the structure referenced by the current
            ' detail and copied to the workbook only by OK or Refresh.
            structureDetail.Structure.HasColor = chkColor.Checked
        Catch ex As Exception
            m_Log.Error("chkColor_CheckedChanged", ex)
            MessageBox.Show(ex.Message, R3Text("SAX"), MessageBoxButtons.OK, MessageBoxIcon.Error)
        End Try
    End Sub
End Class 'frmStructures
