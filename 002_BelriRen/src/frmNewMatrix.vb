Imports SAPConsBase
Imports SAPConsBase.Configuration
Imports SAPConsBase.Logging
Imports Excel = Microsoft.Office.Interop.Excel

''' <summary>
''' Defines a new data matrix at the active cell: its name and, for each characteristic of the
''' aspect, a fixed value or the sheet cells that hold its values (a column of cells lays the
''' characteristic out in the rows, a row of cells in the columns).
''' </summary>
Friend Class frmNewMatrix

    Private Shared ReadOnly m_Logger As ILog = CLogManager.GetLogger(GetType(frmNewMatrix))
    Private ReadOnly m_OriginalParenthWnd As Integer
    Private ReadOnly m_Characteristics As New List(Of CCharUI)
    Private m_Worksheet As Excel.Worksheet
    Private m_ActiveCell As Excel.Range
    Private m_AspectId As String
    ' The preset dialog's choice: copy the values of the referenced cells instead of linking them.
    Private m_IsLdCopy As Boolean

#Region "#################### INNER CLASS CCharUI ####################"
    ''' <summary>
    ''' A characteristic as the dialogs show it, with a value (id and description) and the sheet
    ''' cells its values come from.
    ''' </summary>
    Friend Class CCharUI
        Inherits CCharacteristic

        Private m_ValueId As String = String.Empty
        Private m_ValueDesc As String = String.Empty
        Private m_SheetSource As String = String.Empty

        Public Sub New(ByVal aCharDef As CCharDefinition)
            MyBase.New(aCharDef)
        End Sub

        Public Sub New(ByVal aCharId As String)
            MyBase.New(aCharId)
        End Sub

        Public Property ValueId() As String
            Get
                Return m_ValueId
            End Get
            Set(ByVal value As String)
                m_ValueId = value
                NotifyPropertyChanged("ValueId")
            End Set
        End Property

        Public Property ValueDesc() As String
            Get
                Return m_ValueDesc
            End Get
            Set(ByVal value As String)
                m_ValueDesc = value
                NotifyPropertyChanged("ValueDesc")
            End Set
        End Property

        ''' <summary>
        ''' Reference of the cells that hold the values (a range address or name); empty for none.
        ''' </summary>
        Public Property SheetSource() As String
            Get
                Return m_SheetSource
            End Get
            Set(ByVal value As String)
                m_SheetSource = value
                NotifyPropertyChanged("SheetSource")
            End Set
        End Property
    End Class
#End Region

    Public Sub New()
        InitializeComponent()

        m_OriginalParenthWnd = Utils.FocusChild(Handle)
        Utils.SetFontSettings(Me)

        Icon = ToIcon(Globals.Ribbons.SAPRibbon.ImgListMagenta.Images("XLS"))
        Text = Declaration.R3Text("DOM", Nothing)
        AccessibleName = Text
        lblName.Text = Declaration.R3Text("DMN", Nothing)
        ColumnCharDesc.HeaderText = Declaration.R3Text("CHR", Nothing)
        ColumnValueId.HeaderText = Declaration.R3Text("VID", Nothing)
        ColumnValueDesc.HeaderText = Declaration.R3Text("VDE", Nothing)
        ColumnSheetSource.HeaderText = Declaration.R3Text("LOC", Nothing)
        ColumnIsRequired.HeaderText = Declaration.R3Text("REQ", Nothing)
        ColumnIsRequired.CellTemplate = New CDataGridViewCheckBoxCellFlat
        lblLocation.Text = Declaration.R3Text("LOC", Nothing)
        cmdConfirm.Text = Declaration.R3Text("SVL", Nothing)
        cmdOK.Text = Declaration.R3Text("OKY", Nothing)
        cmdCancel.Text = Declaration.R3Text("CNL", Nothing)
        ToolTip1.SetToolTip(cmdOK, Declaration.R3Text("900", Nothing))
        ToolTip1.SetToolTip(cmdCancel, Declaration.R3Text("901", Nothing))
    End Sub

    ''' <summary>
    ''' The matrix goes on aSheet and its name into aActiveCell. Reads the characteristics of the
    ''' workbook's aspect (asking for one when none is chosen) and their global parameters; a
    ''' parameter that refers to workbook cells is offered through frmPreset. Throws
    ''' CSapWorkbookException when there is no aspect or the user cancels.
    ''' </summary>
    Public Sub SetExcelInfo(ByVal aSheet As Excel.Worksheet, ByVal aActiveCell As Excel.Range)
        If aSheet Is Nothing OrElse aActiveCell Is Nothing Then
            Throw New CSapWorkbookException("Select a cell on the sheet.", MessageBoxIcon.Information)
        End If
        m_Worksheet = aSheet
        m_ActiveCell = aActiveCell

        m_AspectId = Globals.ThisWorkbook.AspectId
        If String.IsNullOrEmpty(m_AspectId) Then
            Using lForm As New frmAspect
                lForm.Initialize()
                If lForm.ShowDialog() = DialogResult.OK Then
                    m_AspectId = Globals.ThisWorkbook.AspectId
                End If
            End Using
        End If
        If String.IsNullOrEmpty(m_AspectId) Then
            Throw New CSapWorkbookException(Declaration.R3Text("NAS", Nothing), MessageBoxIcon.Hand)
        End If

        Dim lDocuInstance As CDocuInstance = Globals.ThisWorkbook.SAPConnection.Documentation
        Dim lGlobalParameters As CGlobalParameterConfigAspectElement = CSettings.LoadGlobalParametersSettings(lDocuInstance.Database).GetAspect(m_AspectId, lDocuInstance.Database)
        m_Characteristics.Clear()
        For Each lCharDef As CCharDefinition In Globals.ThisWorkbook.SAPConnection.AspectDefinitionList(m_AspectId)
            If lCharDef.IsVisible Then
                ' The description is cached as frmPivot does: CSapRange.CreateRange and the dialogs read it from there.
                Globals.ThisWorkbook.LocalCache.AddText(String.Empty, lCharDef.CharId, String.Empty, lCharDef.Description, TextType.CharacteristicLong)
                Dim lChar As New CCharUI(lCharDef)
                Dim lParameter As CGlobalParameterConfigCharacteristicElement = If(lGlobalParameters Is Nothing, Nothing, lGlobalParameters.GetCharacteristic(lCharDef.CharId))
                If lParameter IsNot Nothing AndAlso Not String.IsNullOrEmpty(lParameter.ValueId) Then
                    ' A parameter "=reference" (see frmOptions) names the cells holding the value.
                    If lParameter.ValueId.StartsWith("=", StringComparison.InvariantCulture) AndAlso Globals.ThisWorkbook.IsRangeReferenced(lParameter.ValueId.Substring(1)) Then
                        lChar.SheetSource = lParameter.ValueId.Substring(1)
                    Else
                        lChar.ValueId = lParameter.ValueId
                        lChar.ValueDesc = lParameter.ValueDesc
                    End If
                End If
                m_Characteristics.Add(lChar)
            End If
        Next

        If m_Characteristics.Any(Function(p) Not String.IsNullOrEmpty(p.SheetSource)) Then
            Using lForm As New frmPreset
                lForm.FillData(m_Characteristics.GetEnumerator())
                If lForm.ShowDialog() <> DialogResult.OK Then
                    ' An empty message ends MatrixNew without a message box.
                    Throw New CSapWorkbookException(String.Empty, MessageBoxIcon.None)
                End If
                lForm.Evaluate(m_Characteristics.GetEnumerator())
                m_IsLdCopy = lForm.IsLdCopy
            End Using
        End If

        ' The first free name "<matrix text>n" of the sheet is proposed (a workbook name holds no blank).
        Dim lSheetCodeName As String = m_Worksheet.GetCodeName()
        Dim lIndex As Integer = 1
        Do While Globals.ThisWorkbook.MatrixHeaders.ExistMatrixHeader(lSheetCodeName, Declaration.R3Text("DMN", Nothing) & lIndex)
            lIndex += 1
        Loop
        inpName.Text = Declaration.R3Text("DMN", Nothing) & lIndex

        BindingSourceCharacteristic.DataSource = New CBindingListView(Of CCharUI)(m_Characteristics)
        RefEdit.Address = "'" & m_Worksheet.Name & "'!" & m_ActiveCell.Address()
        ShowCurrent()
    End Sub

    Private ReadOnly Property CurrentCharacteristic() As CCharUI
        Get
            Dim lView As CObjectView(Of CCharUI) = TryCast(BindingSourceCharacteristic.Current, CObjectView(Of CCharUI))
            Return If(lView Is Nothing, Nothing, lView.Object)
        End Get
    End Property

    Private Sub ShowCurrent()
        Dim lChar As CCharUI = CurrentCharacteristic
        If lChar Is Nothing Then
            grpValue.Text = Declaration.R3Message("NWV", String.Empty, Nothing, Nothing)
        Else
            grpValue.Text = Declaration.R3Message("NWV", lChar.CharDesc, Nothing, Nothing)
            If Not String.IsNullOrEmpty(lChar.SheetSource) Then
                RefEdit.Address = lChar.SheetSource
            End If
        End If
    End Sub

    Private Sub BindingSourceCharacteristic_CurrentChanged(ByVal sender As Object, ByVal e As EventArgs) Handles BindingSourceCharacteristic.CurrentChanged
        ShowCurrent()
    End Sub

    ''' <summary>
    ''' The selected cells become the location of the current characteristic, replacing its value.
    ''' </summary>
    Private Sub cmdConfirm_Click(ByVal sender As Object, ByVal e As EventArgs) Handles cmdConfirm.Click
        Try
            Dim lChar As CCharUI = CurrentCharacteristic
            If lChar Is Nothing Then
                Exit Sub
            End If
            If Not String.IsNullOrEmpty(RefEdit.Address) AndAlso Not Globals.ThisWorkbook.IsRangeReferenced(RefEdit.Address) Then
                Throw New CSapWorkbookException(Declaration.R3Text("CEL", Nothing) & ": " & RefEdit.Address, MessageBoxIcon.Exclamation)
            End If
            lChar.SheetSource = RefEdit.Address
            lChar.ValueId = String.Empty
            lChar.ValueDesc = String.Empty
        Catch ex As Exception
            Utils.ShowError(m_Logger, "cmdConfirm_Click", ex)
        End Try
    End Sub

    Private Sub gridCharacteristics_CellEndEdit(ByVal sender As Object, ByVal e As DataGridViewCellEventArgs) Handles gridCharacteristics.CellEndEdit
        ' A typed value replaces the location.
        Dim lChar As CCharUI = CurrentCharacteristic
        If e.ColumnIndex = ColumnValueId.Index AndAlso lChar IsNot Nothing AndAlso Not String.IsNullOrEmpty(lChar.ValueId) Then
            lChar.SheetSource = String.Empty
            lChar.ValueDesc = String.Empty
        End If
    End Sub

    Private Sub cmdOK_Click(ByVal sender As Object, ByVal e As EventArgs) Handles cmdOK.Click
        Try
            If String.IsNullOrEmpty(inpName.Text.Trim()) Then
                inpName.Focus()
                Throw New CSapWorkbookException(Declaration.R3Text("DMN", Nothing), MessageBoxIcon.Exclamation)
            End If
            Dim lMissing As CCharUI = m_Characteristics.FirstOrDefault(Function(p) p.IsRequired AndAlso String.IsNullOrEmpty(p.ValueId) AndAlso String.IsNullOrEmpty(p.SheetSource))
            If lMissing IsNot Nothing Then
                Throw New CSapWorkbookException(Declaration.R3Text("VNS", Nothing) & ": " & lMissing.CharDesc, MessageBoxIcon.Exclamation)
            End If
            CreateMatrix(inpName.Text.Trim())
            DialogResult = DialogResult.OK
            Close()
        Catch ex As Exception
            Utils.ShowError(m_Logger, "cmdOK_Click", ex)
        End Try
    End Sub

    ''' <summary>
    ''' Creates the matrix header, gives every characteristic its value or its SAP range (a linked
    ''' preset is copied as value when the user chose so), writes the name into the active cell and
    ''' makes the matrix the active one of the sheet.
    ''' </summary>
    Private Sub CreateMatrix(ByVal aMatrixName As String)
        Dim lSheetCodeName As String = m_Worksheet.GetCodeName()
        Dim lSaveCursor As Excel.XlMousePointer = Globals.ThisWorkbook.AppCursor
        Globals.ThisWorkbook.AppCursor = Excel.XlMousePointer.xlWait
        Globals.ThisWorkbook.FreezeExcel(False)
        Globals.ThisWorkbook.AutoUnlock()
        Try
            Dim lMatrixHeader As CMatrixHeader = Globals.ThisWorkbook.MatrixHeaders.NewMatrix(lSheetCodeName, aMatrixName, m_AspectId)
            For Each lFormChar As CCharUI In m_Characteristics
                Dim lCharId As String = lFormChar.CharId
                Dim lChar As CCharacteristic = lMatrixHeader.Characteristics.SingleOrDefault(Function(p As CCharacteristic) String.Compare(p.CharId, lCharId, StringComparison.InvariantCulture) = 0)
                If lChar Is Nothing Then
                    lChar = New CCharacteristic(lCharId)
                    lMatrixHeader.Characteristics.Add(lChar)
                End If
                If Not String.IsNullOrEmpty(lFormChar.SheetSource) Then
                    If m_IsLdCopy AndAlso Globals.ThisWorkbook.TryGetExcelName(lFormChar.SheetSource) IsNot Nothing Then
                        lChar.Value = Globals.ThisWorkbook.GetAppRangeValue(lFormChar.SheetSource)
                    Else
                        CSapRange.CreateRange(lFormChar.SheetSource, lCharId, lMatrixHeader, True, True, False, True)
                        lChar.Value = (New CSapRangeName(lCharId, lSheetCodeName, aMatrixName)).BuildName()
                    End If
                ElseIf Not String.IsNullOrEmpty(lFormChar.ValueId) Then
                    lChar.Value = lFormChar.ValueId
                End If
            Next
            ' Without key ranges the matrix reads one figure: its output cell is the one beside the name.
            If Not lMatrixHeader.GetKeyRanges(DirectionType.Horizontal).Concat(lMatrixHeader.GetKeyRanges(DirectionType.Vertical)).Any() Then
                lMatrixHeader.OutputRow = m_ActiveCell.Row
                lMatrixHeader.OutputCol = m_ActiveCell.Column + 1
            End If
            lMatrixHeader.RecreateHeaderRange()
            m_ActiveCell.Value = aMatrixName
            Globals.ThisWorkbook.ActiveMatrixes.SetActiveMatrixName(lSheetCodeName, aMatrixName)
        Finally
            Globals.ThisWorkbook.AutoLock()
            Globals.ThisWorkbook.UnFreezeExcel()
            Globals.ThisWorkbook.UpdateRibbon()
            Globals.ThisWorkbook.AppCursor = lSaveCursor
        End Try
    End Sub

    Private Sub cmdCancel_Click(ByVal sender As Object, ByVal e As EventArgs) Handles cmdCancel.Click
        Close()
    End Sub

    Private Sub frmNewMatrix_FormClosing(ByVal sender As Object, ByVal e As FormClosingEventArgs) Handles Me.FormClosing
        Try
            Utils.FocusParent(Handle, m_OriginalParenthWnd)
        Catch ex As Exception
            m_Logger.Error("frmNewMatrix_FormClosing", ex)
        End Try
    End Sub

End Class
