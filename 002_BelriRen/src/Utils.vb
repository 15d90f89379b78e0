Imports SAPConsBase.Configuration

''' <summary>
''' Window focus and font helpers that every dialog of the workbook uses.
''' </summary>
Friend Module Utils

    ''' <summary>
    ''' Remembers the window that is active when the dialog aHandle opens, so that FocusParent can
    ''' give the focus back to it. Returns 0 when no other window of the program is active.
    ''' </summary>
    Friend Function FocusChild(ByVal aHandle As IntPtr) As Integer
        Dim lActive As Form = Form.ActiveForm
        If lActive Is Nothing OrElse lActive.Handle = aHandle Then
            Return 0
        End If
        Return lActive.Handle.ToInt32()
    End Function

    ''' <summary>
    ''' Gives the focus back to the window that FocusChild remembered for the dialog aHandle.
    ''' </summary>
    Friend Sub FocusParent(ByVal aHandle As IntPtr, ByVal aOriginal As Integer)
        Dim lParent As Form = TryCast(Control.FromHandle(New IntPtr(aOriginal)), Form)
        If aOriginal = 0 OrElse lParent Is Nothing OrElse lParent.IsDisposed OrElse lParent.Handle = aHandle Then
            Exit Sub
        End If
        lParent.Activate()
    End Sub

    ''' <summary>
    ''' Brings the host's main window (the window of no form of this program) to the front.
    ''' </summary>
    Friend Sub FocusExcelWindow()
        For Each lForm As Form In System.Windows.Forms.Application.OpenForms
            If lForm.GetType().Assembly IsNot GetType(Utils).Assembly AndAlso lForm.Visible Then
                lForm.Activate()
                Exit Sub
            End If
        Next
    End Sub

    ''' <summary>
    ''' Shows the error of a dialog's handler: a CSapWorkbookException with its own icon (nothing for
    ''' MessageBoxIcon.None), any other exception logged and shown as an error.
    ''' </summary>
    Friend Sub ShowError(ByVal aLog As SAPConsBase.Logging.ILog, ByVal aMethod As String, ByVal aException As Exception)
        Dim lWorkbookException As CSapWorkbookException = TryCast(aException, CSapWorkbookException)
        If lWorkbookException Is Nothing Then
            aLog.Error(aMethod, aException)
            MessageBox.Show(aException.Message, Declaration.R3Text("SAX", Nothing), MessageBoxButtons.OK, MessageBoxIcon.Error)
        ElseIf lWorkbookException.MessageIcon <> MessageBoxIcon.None Then
            MessageBox.Show(aException.Message, Declaration.R3Text("SAX", Nothing), MessageBoxButtons.OK, lWorkbookException.MessageIcon)
        End If
    End Sub

    Private Declare Function DestroyIcon Lib "user32.dll" (ByVal hIcon As IntPtr) As Boolean

    ''' <summary>
    ''' A dialog's icon drawn from aImage. The icon is a copy that owns its data, so the bitmap and
    ''' the icon handle made from it are released here; DestroyIcon is a Windows call.
    ''' </summary>
    Friend Function ToIcon(ByVal aImage As Image) As Icon
        Using lBitmap As New Bitmap(aImage)
            Dim lHIcon As IntPtr = lBitmap.GetHicon()
            Try
                Using lIcon As Icon = Icon.FromHandle(lHIcon)
                    Return CType(lIcon.Clone(), Icon)
                End Using
            Finally
                If Environment.OSVersion.Platform = PlatformID.Win32NT Then DestroyIcon(lHIcon)
            End Try
        End Using
    End Function

    ''' <summary>
    ''' Applies the fonts and the zoom saved in the options.
    ''' </summary>
    Friend Sub SetFontSettings(ByVal aForm As Form)
        Dim lOptions As COptionsConfigSection = CSettings.LoadOptionsSettings()
        If lOptions Is Nothing Then
            Exit Sub
        End If
        SetFontSettings(aForm, lOptions.FixedFont.Value, lOptions.VariableFont.Value, lOptions.FontZoom.Value)
    End Sub

    ''' <summary>
    ''' The form and its text controls take the variable font, lists and grids the fixed font; both
    ''' are scaled by aZoom percent (0 keeps the size). A font left Nothing keeps the current one.
    ''' </summary>
    Friend Sub SetFontSettings(ByVal aForm As Form, ByVal aFixedFont As Font, ByVal aVariableFont As Font, ByVal aZoom As Integer)
        If aForm Is Nothing Then
            Exit Sub
        End If
        Dim lVariable As Font = ZoomFont(If(aVariableFont, aForm.Font), aZoom)
        aForm.Font = lVariable
        If aFixedFont IsNot Nothing Then
            SetFixedFont(aForm, ZoomFont(aFixedFont, aZoom))
        End If
    End Sub

    Private Function ZoomFont(ByVal aFont As Font, ByVal aZoom As Integer) As Font
        If aZoom <= 0 OrElse aZoom = 100 Then
            Return aFont
        End If
        Return New Font(aFont.FontFamily, aFont.SizeInPoints * aZoom / 100.0F, aFont.Style, GraphicsUnit.Point)
    End Function

    Private Sub SetFixedFont(ByVal aParent As Control, ByVal aFont As Font)
        For Each lControl As Control In aParent.Controls
            If TypeOf lControl Is DataGridView OrElse TypeOf lControl Is TreeView OrElse TypeOf lControl Is ListBox OrElse TypeOf lControl Is ListView Then
                lControl.Font = aFont
            Else
                SetFixedFont(lControl, aFont)
            End If
        Next
    End Sub

End Module
