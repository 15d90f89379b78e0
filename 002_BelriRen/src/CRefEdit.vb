' Lets the user pick an Excel range into a text box and can shrink the host form down to just this
' field while picking. Focusing the box attaches handlers for Excel's selection and
' sheet-activation events, and leaving it detaches them. While attached, selections made in the
' workbook are written into the box as absolute A1 addresses, with a sheet prefix once another
' sheet has been activated. Setting Address goes the other way: it selects the described cells in
' Excel, while a flag stops the selection handler from echoing them back. The button toggles
' between shrinking the parent form and restoring it from the state kept in RefEditState.
Imports System
Imports System.ComponentModel
Imports System.Reflection
Imports Microsoft.Office.Interop.Excel
Imports System.Drawing
Imports System.Windows.Forms

Public Class CRefEdit
    ''' <summary>
    ''' Holds what ResizeParent captures when shrinking so that expanding can put it back, plus the
    ''' sheet bookkeeping that decides whether addresses get a sheet prefix.
    ''' </summary>
    Private Class RefEditState
        Public ParentClientSize As Size ' old clientsize
        Public IsParentMinimized As Boolean
        Public PrevX As Integer ' previous left position of control
        Public PrevY As Integer ' previous top position of control
        Public ParentPrevBorder As FormBorderStyle ' previous border style
        Public IsParentControlBox As Boolean ' previous control box visibility
        Public Anchor As AnchorStyles 'control anchor
        ''' <summary>
        ''' Worksheet active when the box first gained focus; it is set once and never cleared in
        ''' this class.
        ''' </summary>
        Public Sheet As Worksheet
        ''' <summary>
        ''' Becomes True once a sheet with a different name from Sheet is activated, and nothing in
        ''' this class sets it back to False.
        ''' </summary>
        Public CanUseSheetAddress As Boolean
        Public ControlVisibility As New Dictionary(Of Control, Boolean) ' visibility before shrink
    End Class

    Private ReadOnly m_State As RefEditState = New RefEditState()
    ''' <summary>
    ''' Reused on each selection change; it is emptied by setting Length to 0 rather than by
    ''' allocating a new builder.
    ''' </summary>
    Private ReadOnly m_StringBuilder As New System.Text.StringBuilder
    ''' <summary>
    ''' The parent form's MinimumSize, saved on shrink and put back on expand.
    ''' </summary>
    Private m_MinSize As Size
    Private Const FIXED_SIZE_WINDOW_HEIGHT As Integer = 100
    ''' <summary>
    ''' True while the Address setter is selecting cells, so the selection change that this causes
    ''' does not overwrite the text just set.
    ''' </summary>
    Private m_IsAddressInserting As Boolean

    Public Sub New()

        ' This call is required by the Windows Form Designer.
        InitializeComponent()

        Height = FIXED_SIZE_WINDOW_HEIGHT

        ' In the designer, the ribbon image list and R3Text lookups are skipped.
        If Not (LicenseManager.UsageMode = LicenseUsageMode.Designtime) Then
            btnSelectRange.Image = Globals.Ribbons.SAPRibbon.ImgListMagenta.Images.Item("minimize")
            ToolTip1.SetToolTip(btnSelectRange, Declaration.R3Text("CLP", Nothing))
            btnSelectRange.AccessibleName = Declaration.R3Text("CLP", Nothing)
            tboxAddress.AccessibleName = Declaration.R3Text("LOC", Nothing)
        End If
    End Sub

    Public Property Address() As String
        Get
            Return tboxAddress.Text
        End Get
        Set(ByVal value As String)
            m_IsAddressInserting = True
            Try
                tboxAddress.Text = value

                If Not Globals.ThisWorkbook Is Nothing AndAlso Not String.IsNullOrEmpty(value) Then
                    Dim selectedRange As Range = Nothing

                    ' Each comma-separated part becomes its own range, and the parts are merged
                    ' with Union, so "$A$1,$C$3" selects both cells. Any part that Excel cannot
                    ' resolve or merge throws and is skipped by the empty Catch, so the remaining
                    ' parts are still selected.
                    For Each addressPart As String In value.Split(","c)
                        Try
                            Dim r As Range = Globals.ThisWorkbook.Application.Range(addressPart, Missing.Value)

                            If selectedRange Is Nothing Then
                                selectedRange = r
                            Else
                                selectedRange = Globals.ThisWorkbook.Application.Union(selectedRange, r, _
                                    Missing.Value, Missing.Value, Missing.Value, Missing.Value, Missing.Value, Missing.Value, Missing.Value, _
                                    Missing.Value, Missing.Value, Missing.Value, Missing.Value, Missing.Value, Missing.Value, Missing.Value, _
                                    Missing.Value, Missing.Value, Missing.Value, Missing.Value, Missing.Value, Missing.Value, Missing.Value, _
                                    Missing.Value, Missing.Value, Missing.Value, Missing.Value, Missing.Value, Missing.Value, Missing.Value)
                            End If
                        Catch ex As Exception
                        End Try
                    Next

                    If Not selectedRange Is Nothing Then
                        ' The range's sheet is activated first because Excel's Range.Select fails
                        ' on a sheet that is not active.
                        selectedRange.Worksheet.Select()
                        selectedRange.Select()
                    End If
                End If
            Finally
                ' Clears the flag even when Excel throws.
                m_IsAddressInserting = False
            End Try
        End Set
    End Property

    Private Sub ExcelEvent_SheetActivate(ByVal aSheet As Object)
        Dim activeSheet As Worksheet = TryCast(aSheet, Worksheet)
        ' Once the flag is set, later activations are ignored, so switching back to the original
        ' sheet still yields prefixed addresses.
        If Not activeSheet Is Nothing AndAlso Not m_State.CanUseSheetAddress Then
            m_State.CanUseSheetAddress = String.Compare(activeSheet.Name, m_State.Sheet.Name, StringComparison.InvariantCulture) <> 0
        End If
    End Sub

    Private Sub ExcelEvent_SheetSelectionChange(ByVal aSheet As Object, ByVal aTarget As Range)
        ' Skips selections made by the Address setter and events from sheets that are not
        ' worksheets.
        If m_IsAddressInserting OrElse TryCast(aSheet, Worksheet) Is Nothing Then Return

        m_StringBuilder.Length = 0
        ' If any Excel call fails, the box keeps its previous text.
        Try
            If m_State.CanUseSheetAddress Then
                ' Each area gets its own quoted prefix. For example, A1:B2 and D4 on sheet Data
                ' give 'Data'!$A$1:$B$2,'Data'!$D$4, which the Address setter can split on commas
                ' again.
                For Each area As Range In aTarget.Areas
                    If m_StringBuilder.Length > 0 Then m_StringBuilder.Append(","c)
                    m_StringBuilder.Append("'"c)
                    m_StringBuilder.Append(area.Worksheet.Name)
                    m_StringBuilder.Append("'!")
                    m_StringBuilder.Append(area.Address(True, True, XlReferenceStyle.xlA1, Missing.Value, Missing.Value))
                Next
            Else
                ' Without a prefix, A1:B2 becomes $A$1:$B$2.
                m_StringBuilder.Append(aTarget.Address(True, True, XlReferenceStyle.xlA1, Missing.Value, Missing.Value))
            End If
            tboxAddress.Text = m_StringBuilder.ToString
        Catch
        End Try
    End Sub

    ''' <summary>
    ''' Follows Excel's selection and sheet changes while the address box has the focus.
    ''' </summary>
    Private Sub SinkEvents()
        ' Runs on every Enter, and UnsinkEvents runs on every Leave, so the handlers are live only
        ' while the box has focus.
        AddHandler Globals.ThisWorkbook.Application.SheetSelectionChange, AddressOf ExcelEvent_SheetSelectionChange
        AddHandler Globals.ThisWorkbook.Application.SheetActivate, AddressOf ExcelEvent_SheetActivate
    End Sub

    Private Sub UnsinkEvents()
        RemoveHandler Globals.ThisWorkbook.Application.SheetSelectionChange, AddressOf ExcelEvent_SheetSelectionChange
        RemoveHandler Globals.ThisWorkbook.Application.SheetActivate, AddressOf ExcelEvent_SheetActivate
    End Sub

    Private Sub btnSelectRange_Click(sender As Object, e As EventArgs) Handles btnSelectRange.Click
        ' ResizeParent reads IsParentMinimized before the toggle below. False means shrink now;
        ' True means expand.
        ResizeParent()
        m_State.IsParentMinimized = Not m_State.IsParentMinimized
        If m_State.IsParentMinimized Then
            btnSelectRange.Image = Globals.Ribbons.SAPRibbon.ImgListMagenta.Images.Item("maximize")
            ToolTip1.SetToolTip(btnSelectRange, Declaration.R3Text("EXP", Nothing))
            btnSelectRange.AccessibleName = Declaration.R3Text("EXP", Nothing)
        Else
            btnSelectRange.Image = Globals.Ribbons.SAPRibbon.ImgListMagenta.Images.Item("minimize")
            ToolTip1.SetToolTip(btnSelectRange, Declaration.R3Text("CLP", Nothing))
            btnSelectRange.AccessibleName = Declaration.R3Text("CLP", Nothing)
        End If
        ' Clicking the button takes focus from the box, so returning focus re-attaches the Excel
        ' handlers through tboxAddress_Enter.
        tboxAddress.Focus()
    End Sub

    Private Sub tboxAddress_Enter(sender As Object, e As EventArgs) Handles tboxAddress.Enter
        SinkEvents()
        ' Only the first focus records the sheet, so CanUseSheetAddress always compares against
        ' that sheet.
        If m_State.Sheet Is Nothing Then m_State.Sheet = Globals.ThisWorkbook.ActiveWorksheet
    End Sub

    Private Sub tboxAddress_Leave(sender As Object, e As EventArgs) Handles tboxAddress.Leave
        UnsinkEvents()
    End Sub

    Protected Sub ResizeParent()
        Dim parentForm As Form = GetParentForm(Parent)
        ' A control that is not on any form is left untouched.
        If parentForm Is Nothing Then Return
        If m_State.IsParentMinimized Then
            parentForm.MinimumSize = m_MinSize
        Else
            m_MinSize = parentForm.MinimumSize
            ' A zero minimum lets the form shrink below its designed minimum size.
            parentForm.MinimumSize = New Size(0, 0)
        End If
        For Each parentControl As Control In parentForm.Controls
            ' Every top-level control except the one holding this field is hidden on shrink and
            ' given back its earlier visibility on expand; matching is by Name.
            If parentControl.Name <> Parent.Name Then
                If m_State.IsParentMinimized Then
                    Dim wasVisible As Boolean
                    ' A control with no recorded visibility is shown.
                    If Not m_State.ControlVisibility.TryGetValue(parentControl, wasVisible) Then wasVisible = True
                    parentControl.Visible = wasVisible
                Else
                    m_State.ControlVisibility(parentControl) = parentControl.Visible
                    parentControl.Visible = False
                End If
            End If

        Next parentControl
        ' Runs after the hiding loop because, when this field sits in a nested container, its
        ' top-level ancestor was hidden there unless its name equals Parent's. This call shows
        ' that ancestor and every other ancestor again.
        Dim newSize = MakeMeVisibleOnTableLayout()
        If m_State.IsParentMinimized Then
            parentForm.ClientSize = m_State.ParentClientSize
            Anchor = m_State.Anchor
            ' take control to its previous state
            Left = m_State.PrevX
            Top = m_State.PrevY
            ' return its previous border style to the parent form
            parentForm.FormBorderStyle = m_State.ParentPrevBorder

            ' return its previous control box visibility to the parent form
            parentForm.ControlBox = m_State.IsParentControlBox
        Else
            m_State.ParentClientSize = parentForm.ClientSize
            m_State.PrevX = Left
            m_State.PrevY = Top
            m_State.Anchor = Anchor
            ' An empty Size means no TableLayoutPanel or GroupBox was found above Parent, so the
            ' form is sized to the direct parent instead.
            If newSize = New Size Then
                parentForm.ClientSize() = New Size(Parent.Width, Parent.Height)
            Else
                parentForm.ClientSize() = newSize
            End If

            ' make the cRrefEdit control to be placed initially
            ' left top of its parent
            Left = 0
            Top = 0

            ' set parent border to fixed dialog before resize form
            m_State.ParentPrevBorder = parentForm.FormBorderStyle
            ' The form has a fixed dialog border and no control box while shrunk; the old values
            ' are stored for the expand branch.
            parentForm.FormBorderStyle = FormBorderStyle.FixedDialog
            ' set parent control box to false before resize form
            m_State.IsParentControlBox = parentForm.ControlBox
            parentForm.ControlBox = False
        End If
    End Sub

    Private Function GetParentForm(aControl As Control) As Form
        If aControl Is Nothing Then Return Nothing
        Dim parentForm As Form = TryCast(aControl, Form)
        ' Walks up recursively, starting with aControl itself, and returns Nothing when the chain
        ' ends without reaching a form.
        Return If(parentForm Is Nothing, GetParentForm(aControl.Parent), parentForm)
    End Function

    ''' <summary>
    ''' Collects Parent and all its ancestors, then makes them visible outermost first and this
    ''' control last. It returns the client size of the outermost TableLayoutPanel or GroupBox above
    ''' Parent, because later matches overwrite earlier ones; Parent itself is never tested. A
    ''' GroupBox inside a 400x200 TableLayoutPanel inside a form gives 400x200. With no such
    ''' container, it returns an empty Size.
    ''' </summary>
    Private Function MakeMeVisibleOnTableLayout() As Size
        Dim res As New List(Of Control)()
        Dim controlParent As Control = Parent
        Dim clientSize As New Size
        While controlParent IsNot Nothing
            res.Add(controlParent)
            controlParent = controlParent.Parent
            If TypeOf controlParent Is TableLayoutPanel OrElse TypeOf controlParent Is System.Windows.Forms.GroupBox Then
                clientSize = New Size(controlParent.ClientSize.Width, controlParent.ClientSize.Height)
            End If
        End While
        ' Reversed so that outer containers become visible before inner ones.
        res.Reverse()
        For Each parentControl As Control In res
            parentControl.Visible = True
        Next parentControl
        Visible = True
        Return clientSize
    End Function

    Public Sub SelectAll()
        tboxAddress.SelectAll()
    End Sub
End Class
