' Builds a tree in trvList that explains where the value of one Excel cell comes from; callers
' create the form and then pass the cell to TraceSource. If the workbook is connected and the cell
' holds a formula that CSapCellFormula accepts, DocumentSAPCell lists the parts of the parsed
' formula under one root node. Otherwise each matrix header on the cell's sheet gets a root node
' keyed "sheet@matrix", and DocumentValue adds one child per characteristic under that key. A
' matrix whose row and column do not both match the cell is removed again, and a message node is
' added if nothing is left. The constructor stores the focus value from FocusChild, and closing
' the form passes it back to FocusParent.
Imports SAPConsBase.Configuration
Imports SAPConsBase.Extensions
Imports SAPConsBase.Logging
Imports SAPConsBase.Utils
Imports SAPExcelXMLSS.Declaration
Imports SAPExcelXMLSS.Utils
Imports SAPExcelXMLSS.Windows
Imports System.Drawing.Printing
Imports System.Globalization
Imports Microsoft.Office.Interop
Imports Microsoft.Office.Tools.Excel
Imports Excel = Microsoft.Office.Interop.Excel

Friend Class frmTraceSource
	Private Shared ReadOnly m_Log As ILog = CLogManager.GetLogger(GetType(frmTraceSource))
	''' <summary>
	''' Value returned by FocusChild in the constructor, handed back to FocusParent when the form
	''' closes.
	''' </summary>
	Private ReadOnly m_OriginalParenthWnd As Integer
	''' <summary>
	''' LocalCache.GetText results are compared with this value; when they are equal, the raw node
	''' characteristic id is shown instead of a cached name.
	''' </summary>
	Public Const UNKNOWN_VALUE As String = "# ??? #"

	''' <summary>
	''' Captions and tooltips come from R3Text lookups. FocusChild runs last, after reading
	''' Me.Handle has made sure the window handle exists.
	''' </summary>
	Public Sub New()
		MyBase.New()

		Me.InitializeComponent()
		SetFontSettings(Me)

		Me.Icon = ToIcon(Globals.Ribbons.SAPRibbon.ImgListMagenta.Images("XLS"))

		Me.Text = R3Text("CSC", Nothing)
		Me.AccessibleName = Me.Text
		ToolTip1.SetToolTip(trvList, R3Text("927", Nothing))
		cmdClose.Text = R3Text("CLS", Nothing)
		ToolTip1.SetToolTip(cmdClose, R3Text("CLW", Nothing))
		m_OriginalParenthWnd = FocusChild(Me.Handle)
	End Sub

	Private Sub frmTraceSource_Load(ByVal sender As Object, ByVal e As EventArgs) Handles MyBase.Load
        Dim visibleScreen = Screen.FromControl(Me)
        ' The designed size becomes the minimum, so the form can only grow, up to the working area
        ' of the screen that shows it.
        MinimumSize = New Size(Width, Height)
        MaximumSize = New Size(visibleScreen.WorkingArea.Width, visibleScreen.WorkingArea.Height)
	End Sub


	Private Sub frmTraceSource_FormClosing(eventSender As Object, eventArgs As FormClosingEventArgs) Handles MyBase.FormClosing
		' Failures while restoring focus are logged and swallowed, so they do not stop the form
		' from closing.
		Try
			FocusParent(Me.Handle, m_OriginalParenthWnd)
		Catch ex As Exception
		    m_Log.Error("frmTraceSource1_FormClosing", ex)
		End Try
	End Sub

#Region " >>>> Print "

	Private Sub cmdPrint_Click(eventSender As Object, eventArgs As EventArgs)
		Using pd As New PrintDocument()
			AddHandler pd.PrintPage, AddressOf PrintPageHandler
			' Print raises PrintPage for each page before it returns, so the handler is detached
			' only after printing has ended.
			pd.Print()
			RemoveHandler pd.PrintPage, AddressOf PrintPageHandler
		End Using
	End Sub

	Private Shared ReadOnly _drawFont As New Font("Microsoft San Serif", 12)
	Private Shared ReadOnly _drawBrush As New SolidBrush(Color.Black)

	Private Sub PrintPageHandler(sender As Object, args As PrintPageEventArgs)
		args.Graphics.DrawString("Implement this method.", _drawFont, _drawBrush, 50, 50)
	End Sub

#End Region ' Print

#Region " >>>> TraceSource - main internal method "

	''' <summary>
	''' Does nothing when the workbook is not connected. The formula path returns early. The matrix
	''' path builds one root per matrix header, and each root must exist before DocumentValue looks
	''' it up by key.
	''' </summary>
	Friend Sub TraceSource(cell As Excel.Range)
		If Globals.ThisWorkbook.IsConnected Then
            ' Only text that starts with "=" takes the formula path. Cells with constants fall
            ' through to the matrix search.
            Dim cmdlLine As String = CStr(cell.Formula)
			If Not String.IsNullOrEmpty(cmdlLine) AndAlso cmdlLine.StartsWith("=") Then
				If CSapCellFormula.IsValidFormula(cmdlLine) Then
					DocumentSAPCell(CStr(cell.Formula))
				Else
					trvList.Nodes.Add(R3Message("CS0", CStr(cell.Formula), Nothing, Nothing))
				End If
				Return
			End If

			Dim wsCodeName As String = cell.Worksheet.GetCodeName()
			For Each matrixHdr As CMatrixHeader In Globals.ThisWorkbook.MatrixHeaders.GetMatrixHeaders(wsCodeName, False)
				Dim matrixFound As Boolean = False
				Dim classFound As Boolean = False
				Dim matrixname As String = matrixHdr.MatrixName
				' The key "code name@matrix name" is the one DocumentValue searches for, so this
				' root must be added before any characteristic is documented.
				Dim fillNodes As TreeNode = trvList.Nodes.Add(wsCodeName & "@" & matrixname, R3Text("DMN", Nothing) & ": " & matrixname)
				For Each characteristic As CCharacteristic In matrixHdr.Characteristics
					Dim value As String = characteristic.Value
					If Not String.IsNullOrEmpty(value) Then
						If Globals.ThisWorkbook.IsRangeReferenced(value) Then
							Dim RangeRows As Integer = cell.Application.Range(value).Rows.Count
							Dim rangeCols As Integer = cell.Application.Range(value).Columns.Count
							' RangeRows > 1 is tested before rangeCols, so a block with several
							' rows and several columns is matched by row only.
							If RangeRows = 1 And rangeCols = 1 Then
								DocumentValue(matrixname, wsCodeName, characteristic, value)
							ElseIf RangeRows > 1 Then
								Dim FirstRow As Integer = cell.Application.Range(value).Row
								' Example: B5:B9 gives FirstRow 5 and LastRow 9. For a cell in row
								' 7, Cells(7 - 5 + 1) = Cells(3) is B7, and its A1 address is
								' documented.
								Dim LastRow As Integer = FirstRow + RangeRows - 1
								If FirstRow <= cell.Row And LastRow >= cell.Row Then
									DocumentValue(matrixname, wsCodeName, characteristic, CType(cell.Application.Range(value).Cells(cell.Row - FirstRow + 1), Excel.Range).Address(, , Excel.XlReferenceStyle.xlA1))
									' Only a row range that covers the cell sets matrixFound.
									' Value is non-empty here, so this sets it to True.
									matrixFound = matrixFound Or Not String.IsNullOrEmpty(value)
								End If
							ElseIf rangeCols > 1 Then
								Dim FirstCol As Integer = cell.Application.Range(value).Column
								Dim LastCol As Integer = FirstCol + rangeCols - 1
								If FirstCol <= cell.Column And LastCol >= cell.Column Then
									' Example: D3:H3 gives FirstCol 4 and LastCol 8. A cell in
									' column F (6) uses column index 6 - 4 + 1 = 3.
									DocumentValue(matrixname, wsCodeName, characteristic, CType(cell.Application.Range(value).Cells(, cell.Column - FirstCol + 1), Excel.Range).Address(, , Excel.XlReferenceStyle.xlA1))
									classFound = classFound Or Not String.IsNullOrEmpty(value)
								End If
							End If
						Else
							' Values that are not range references are documented as literal text.
							DocumentValue(matrixname, wsCodeName, characteristic, value)
						End If
					End If
				Next
				' A cell on the header's output column or output row also counts as a match for
				' that axis.
				If Not classFound AndAlso cell.Column = matrixHdr.OutputCol Then classFound = True
				If Not matrixFound AndAlso cell.Row = matrixHdr.OutputRow Then matrixFound = True

				' Removing the root by its index also drops every characteristic node already
				' added under it.
				If Not (classFound And matrixFound) Then
					trvList.Nodes.RemoveAt(fillNodes.Index)
				End If
			Next

			If trvList.Nodes.Count = 0 Then
				' The message carries the cell's Value2 as text, or an empty string for a blank
				' cell.
				trvList.Nodes.Add(R3Message("CS1", If(cell.Value2 Is Nothing, String.Empty, CStr(cell.Value2)), Nothing, Nothing))
			End If

			' Only the top-level nodes are expanded.
			For Each node As TreeNode In trvList.Nodes
				node.Expand()
			Next
		End If
	End Sub

	''' <summary>
	''' Referenced values are resolved into a CVector and shown with hierarchy details. Other values
	''' become a single "description: value" child. Tag "1" marks characteristic-level nodes and "2"
	''' marks their detail children.
	''' </summary>
	Private Sub DocumentValue(matrixname As String, sheetname As String, characteristics As CCharacteristic, value As String)
		Dim vec As New SAPConsBase.CVector
		If Globals.ThisWorkbook.IsRangeReferenced(value) Then
			CSapCellFormula.ResolveValue(Globals.ThisWorkbook.GetAppRange(value), vec)
            ' The child key is "matrix@CharId", and later lookups use it to attach details. The
            ' initial text "description: ValueId" is kept only when the vector is neither a set
            ' nor hierarchical.
            Dim fillNodes As TreeNode = trvList.Nodes.Find(sheetname & "@" & matrixname, True)(0).Nodes.Add(matrixname & "@" & characteristics.CharId, characteristics.CharDesc & ": " & vec.ValueId)
			fillNodes.Tag = CStr(1)
			If vec.IsSet Then
				fillNodes.Text = characteristics.CharDesc & ": " & R3Message("CS2", vec.ValueId, Nothing, Nothing)
			ElseIf Not String.IsNullOrEmpty(vec.HierId) Then
				' Hierarchy details are appended as children of the characteristic node in a fixed
				' order: hierarchy, node characteristic, parent, level, node flag.
				trvList.Nodes.Find(fillNodes.Name, True)(0).Nodes.Add(R3Message("CS3", vec.HierId, Nothing, Nothing)).Tag = CStr(2)
                If Not String.IsNullOrEmpty(vec.NodeCharId) Then
                    ' "@UNPO@" and "UNPO" are handled alike: the ValueId is shown through CS5. Any
                    ' other id is replaced by its cached name, unless the cache returns
                    ' UNKNOWN_VALUE.
                    If String.Compare(vec.NodeCharId, "@UNPO@", System.StringComparison.InvariantCulture) = 0 OrElse String.Compare(vec.NodeCharId, "UNPO", System.StringComparison.InvariantCulture) = 0 Then
                        fillNodes.Text = characteristics.CharDesc
                        trvList.Nodes.Find(fillNodes.Name, True)(0).Nodes.Add(R3Message("CS5", vec.ValueId, Nothing, Nothing)).Tag = CStr(2)
                    Else
                        fillNodes.Text = characteristics.CharDesc
                        Dim fvNODE_CHARNAM As String = Globals.ThisWorkbook.LocalCache.GetText("", vec.NodeCharId, SAPConsBase.TextType.NODE_CHARNAM, String.Empty)
                        If fvNODE_CHARNAM = UNKNOWN_VALUE Then fvNODE_CHARNAM = vec.NodeCharId
                        trvList.Nodes.Find(fillNodes.Name, True)(0).Nodes.Add(R3Message("CS6", fvNODE_CHARNAM, Nothing, Nothing)).Tag = CStr(2)
                        trvList.Nodes.Find(fillNodes.Name, True)(0).Nodes.Add(R3Message("CS4", vec.ValueId, Nothing, Nothing)).Tag = CStr(2)
                    End If
                Else
					fillNodes.Text = characteristics.CharDesc & ": " & R3Message("CS4", vec.ValueId, Nothing, Nothing)
				End If
				If Not String.IsNullOrEmpty(vec.ParentCharId) Then
					trvList.Nodes.Find(fillNodes.Name, True)(0).Nodes.Add(R3Message("CS7", vec.ParentCharId, Nothing, Nothing)).Tag = CStr(2)
				End If
				' A level of 0 adds no line.
				If vec.HierLevel <> 0 Then
					trvList.Nodes.Find(fillNodes.Name, True)(0).Nodes.Add(R3Message("CS9", vec.HierLevel.ToString, Nothing, Nothing)).Tag = CStr(2)
				End If
				' Exactly one of CSA or CSB is added, depending on IsNode.
				If vec.IsNode Then
					trvList.Nodes.Find(fillNodes.Name, True)(0).Nodes.Add(R3Text("CSA", Nothing)).Tag = CStr(2)
				Else
					trvList.Nodes.Find(fillNodes.Name, True)(0).Nodes.Add(R3Text("CSB", Nothing)).Tag = CStr(2)
				End If
			End If
			' The compound characteristic is listed for every resolved reference, whether or not
			' it is hierarchical.
			If Not String.IsNullOrEmpty(vec.CompoundChar) Then
				trvList.Nodes.Find(fillNodes.Name, True)(0).Nodes.Add(R3Text("CS8", Nothing) & vec.CompoundChar).Tag = CStr(2)
			End If
		Else
			trvList.Nodes.Find(sheetname & "@" & matrixname, True)(0).Nodes.Add(characteristics.CharDesc & ": " & value).Tag = CStr(1)
		End If
	End Sub

	''' <summary>
	''' Adds one root with key "@@" and Tag "1". Each part of the parsed formula becomes a Tag "2"
	''' child only when it is non-empty or non-zero.
	''' </summary>
	Private Sub DocumentSAPCell(ByRef formula As String)
		Dim sapFormula As CSapCellFormula = CSapCellFormula.ParseFormula(formula)
		Dim charID As String = sapFormula.CharId
		Dim valueID As String = sapFormula.ValueId
		Dim fvREFERENCE As String = sapFormula.Reference
		Dim hierLevel As Integer = sapFormula.HierLevel
		Dim hierID As String = sapFormula.HierId
		Dim parentCharID As String = sapFormula.ParentCharId
		Dim indent As Integer = sapFormula.Indent
		Dim isSet As Boolean = sapFormula.IsSet
		Dim isNode As Boolean = sapFormula.IsNode
		Dim ddText = sapFormula.TextType
		Dim fvNODE_CHARNAM As String = sapFormula.NodeCharId
		Dim CHARNAM_With_LeadingZeros As String = sapFormula.CompoundChar
		Dim objectID As Long = sapFormula.ObjectId
		Dim lazyFlag As Integer = CInt(sapFormula.LazyCompound)
		Dim fillNodes As TreeNode = trvList.Nodes.Add("@@", R3Message("CSD", formula, Nothing, Nothing))
		fillNodes.Tag = CStr(1)
		If Not String.IsNullOrEmpty(valueID) Then
			trvList.Nodes.Find(fillNodes.Name, True)(0).Nodes.Add(R3Message("CSE", valueID, Nothing, Nothing)).Tag = CStr(2)
		Else
			' Without a ValueId, the Reference is used as valueID in the later CS5 and CS2
			' messages.
			valueID = fvREFERENCE
		End If
		If Not String.IsNullOrEmpty(fvREFERENCE) Then
			trvList.Nodes.Find(fillNodes.Name, True)(0).Nodes.Add(R3Message("CSF", fvREFERENCE, Nothing, Nothing)).Tag = CStr(2)
		End If
		If Not String.IsNullOrEmpty(hierID) Then
			trvList.Nodes.Find(fillNodes.Name, True)(0).Nodes.Add(R3Message("CS3", hierID, Nothing, Nothing)).Tag = CStr(2)
			If hierLevel <> 0 Then trvList.Nodes.Find(fillNodes.Name, True)(0).Nodes.Add(R3Message("CS9", hierLevel.ToString, Nothing, Nothing)).Tag = CStr(2)
			If Not String.IsNullOrEmpty(parentCharID) Then trvList.Nodes.Find(fillNodes.Name, True)(0).Nodes.Add(R3Message("CS7", parentCharID, Nothing, Nothing)).Tag = CStr(2)
			If isNode Then
				trvList.Nodes.Find(fillNodes.Name, True)(0).Nodes.Add(R3Text("CSA", Nothing)).Tag = CStr(2)
			Else
				trvList.Nodes.Find(fillNodes.Name, True)(0).Nodes.Add(R3Text("CSB", Nothing)).Tag = CStr(2)
			End If
            ' An empty NodeCharId adds nothing. Otherwise the same UNPO rule and cache fallback as
            ' in DocumentValue apply, and charID is overwritten only by the looked-up name.
            If fvNODE_CHARNAM = "" Then
            ElseIf fvNODE_CHARNAM = "@UNPO@" Or fvNODE_CHARNAM = "UNPO" Then
                trvList.Nodes.Find(fillNodes.Name, True)(0).Nodes.Add(R3Message("CS5", valueID, Nothing, Nothing)).Tag = CStr(2)
            Else
                charID = Globals.ThisWorkbook.LocalCache.GetText("", fvNODE_CHARNAM, SAPConsBase.TextType.NODE_CHARNAM, String.Empty)
                If charID = UNKNOWN_VALUE Then charID = fvNODE_CHARNAM
                trvList.Nodes.Find(fillNodes.Name, True)(0).Nodes.Add(R3Message("CS6", charID, Nothing, Nothing)).Tag = CStr(2)
            End If
		End If
		If isSet Then trvList.Nodes.Find(fillNodes.Name, True)(0).Nodes.Add(R3Message("CS2", valueID, Nothing, Nothing)).Tag = CStr(2)
		If Not String.IsNullOrEmpty(CHARNAM_With_LeadingZeros) Then
			trvList.Nodes.Find(fillNodes.Name, True)(0).Nodes.Add(R3Text("CS8", Nothing) & CHARNAM_With_LeadingZeros).Tag = CStr(2)
			' LazyCompound is tested as bit flags. With bit 1 clear, CSG follows the compound
			' line. Bit 8 adds CSM whether or not a compound exists. Example: 9 skips CSG but adds
			' CSM.
			If (lazyFlag And 1) = 0 Then trvList.Nodes.Find(fillNodes.Name, True)(0).Nodes.Add(R3Message("CSG", Nothing, Nothing, Nothing)).Tag = CStr(2)
		End If
		If (lazyFlag And 8) = 8 Then trvList.Nodes.Find(fillNodes.Name, True)(0).Nodes.Add(R3Message("CSM", Nothing, Nothing, Nothing)).Tag = CStr(2)
		' An ObjectId of 0 is not shown. Other ids are formatted with the invariant culture.
		If objectID <> 0 Then trvList.Nodes.Find(fillNodes.Name, True)(0).Nodes.Add(R3Message("CSH", objectID.ToString(CultureInfo.InvariantCulture), Nothing, Nothing)).Tag = CStr(2)
		fillNodes.Expand()
	End Sub

	Private Sub cmdClose_Click(eventSender As Object, eventArgs As EventArgs) Handles cmdClose.Click
		' Closing raises FormClosing, which restores focus.
		Close()
	End Sub

#End Region
End Class
