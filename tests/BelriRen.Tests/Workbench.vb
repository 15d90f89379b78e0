Imports System.Reflection
Imports System.Windows.Forms
Imports Excel = Microsoft.Office.Interop.Excel

''' <summary>
''' Starts the workbook through the start program's loader, with a fresh settings folder, and answers the
''' dialogs that the program opens.
''' </summary>
Partial Public NotInheritable Class Workbench
    Implements IDisposable

    Public ReadOnly Session As ExcelHost.HostSession
    Private ReadOnly m_Answers As New List(Of KeyValuePair(Of String, Action(Of Form)))
    Private ReadOnly m_Handled As New HashSet(Of Form)
    Private ReadOnly m_Timer As New Timer With {.Interval = 50}

    Public Sub New(Optional aFile As String = Nothing, Optional aMacros As ExcelHost.CMacroModule = Nothing)
        Dim lHome As String = IO.Path.Combine(IO.Path.GetTempPath(), "belriren-test-" & Guid.NewGuid().ToString("N"))
        IO.Directory.CreateDirectory(lHome)
        Environment.SetEnvironmentVariable("BELRIREN_HOME", lHome)
        ' A workbook saved without a path of its own (as Excel's "Book1") lands in the current folder.
        Environment.CurrentDirectory = lHome
        ' Globals accepts one workbook per process; each test starts its own.
        For Each lName As String In {"_factory", "_ThisWorkbook", "_SAPSheet", "_ThisRibbonCollection"}
            GetType(BelriRen.Globals).GetField(lName, BindingFlags.NonPublic Or BindingFlags.Static).SetValue(Nothing, Nothing)
        Next
        ' Dialogs are modal: a timer finds them in whatever message loop runs, also a dialog's own.
        AddHandler m_Timer.Tick, AddressOf AnswerDialogs
        m_Timer.Start()
        Session = ExcelHost.HostLoader.Start(aFile, aMacros)
    End Sub

    Public ReadOnly Property Workbook As BelriRen.ThisWorkbook
        Get
            Return CType(Session.HostItem, BelriRen.ThisWorkbook)
        End Get
    End Property

    Public ReadOnly Property Ribbon As BelriRen.SAPRibbon
        Get
            Return BelriRen.Globals.Ribbons.SAPRibbon
        End Get
    End Property

    Public ReadOnly Property Sheet As Excel.Worksheet
        Get
            Return CType(Session.Application.ActiveSheet, Excel.Worksheet)
        End Get
    End Property

    ''' <summary>Answers the next open form whose type name (or, for a message box, text) contains aKey.</summary>
    Public Sub Answer(aKey As String, aHandler As Action(Of Form))
        m_Answers.Add(New KeyValuePair(Of String, Action(Of Form))(aKey, aHandler))
    End Sub

    ''' <summary>Presses the button whose text contains aText on a form.</summary>
    Public Shared Sub Press(aForm As Form, aText As String)
        Dim lItem As ToolStripItem = Controls(Of ToolStrip)(aForm).SelectMany(Function(t) t.Items.Cast(Of ToolStripItem)()).FirstOrDefault(Function(i) i.Name = aText OrElse i.Text = aText)
        If lItem IsNot Nothing Then
            lItem.PerformClick()
        Else
            Controls(Of Button)(aForm).First(Function(b) b.Name = aText OrElse b.Text.Contains(aText)).PerformClick()
        End If
    End Sub

    ''' <summary>Types into the named text box as a user does: the text, then leaving the field (validation).</summary>
    Public Shared Sub Fill(aForm As Form, aName As String, aText As String)
        Find(Of Control)(aForm, aName).Text = aText
        aForm.ValidateChildren()
    End Sub

    Public Shared Function Controls(Of T As Control)(aParent As Control) As IEnumerable(Of T)
        Dim lResult As New List(Of T)
        For Each lChild As Control In aParent.Controls
            If TypeOf lChild Is T Then lResult.Add(CType(lChild, T))
            lResult.AddRange(Controls(Of T)(lChild))
        Next
        Return lResult
    End Function

    Public Shared Function Find(Of T As Control)(aForm As Form, aName As String) As T
        Return Controls(Of T)(aForm).First(Function(c) c.Name = aName)
    End Function

    ''' <summary>Runs the pending Windows messages, so that non-modal forms and their events get their turn.</summary>
    Public Shared Sub Pump()
        For i As Integer = 1 To 5
            Application.DoEvents()
        Next
    End Sub

    Private Sub AnswerDialogs(sender As Object, e As EventArgs)
        For Each lForm As Form In Application.OpenForms.Cast(Of Form)().ToList()
            If m_Handled.Contains(lForm) OrElse Not lForm.Visible Then Continue For
            Dim lText As String = lForm.GetType().Name & " " & lForm.Text & " " & String.Join(" ", Controls(Of Label)(lForm).Select(Function(l) l.Text))
            Dim lIndex As Integer = m_Answers.FindIndex(Function(a) lText.Contains(a.Key))
            If lIndex < 0 Then Continue For
            Dim lAnswer As Action(Of Form) = m_Answers(lIndex).Value
            m_Answers.RemoveAt(lIndex)
            m_Handled.Add(lForm)
            ' A dialog shown again (the same instance) is answered again.
            AddHandler lForm.VisibleChanged, Sub() m_Handled.Remove(lForm)
            ' Each answer runs from a timer of its own: a timer does not tick again while its own
            ' Tick runs, and an answer may open the next dialog.
            Dim lOnce As New Timer With {.Interval = 1}
            AddHandler lOnce.Tick, Sub()
                                       lOnce.Dispose()
                                       lAnswer(lForm)
                                   End Sub
            lOnce.Start()
        Next
    End Sub

    ''' <summary>Answers still waiting: a dialog that a test expected did not open.</summary>
    Public ReadOnly Property Unanswered As IEnumerable(Of String)
        Get
            Return m_Answers.Select(Function(a) a.Key)
        End Get
    End Property

    Public Sub Dispose() Implements IDisposable.Dispose
        m_Timer.Dispose()
        For Each lForm As Form In Application.OpenForms.Cast(Of Form)().ToList()
            lForm.Close()
        Next
        Session.Runtime.Shutdown()
    End Sub
End Class
