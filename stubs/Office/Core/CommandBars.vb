' Stand-in for the Office command bars (Microsoft.Office.Core.CommandBars, CommandBar, CommandBarControls,
' CommandBarControl, CommandBarButton, CommandBarPopup): Excel's cell context menu and the controls added to it.
Namespace Microsoft.Office.Core

    Public Enum MsoControlType
        msoControlButton = 1
        msoControlPopup = 10
    End Enum

    ''' <summary>The command bars of one application; "Cell" is the cell context menu.</summary>
    Public Class CommandBars
        Implements IEnumerable

        ''' <summary>
        ''' Only the cell context menu exists in this stub, so looking up any other bar by name
        ''' throws, whereas Excel's CommandBars holds many built-in bars such as the worksheet menu
        ''' bar.
        ''' </summary>
        Private ReadOnly m_Bars As New List(Of CommandBar) From {New CommandBar("Cell")}

        Public ReadOnly Property Count As Integer
            Get
                Return m_Bars.Count
            End Get
        End Property

        ''' <summary>By name or by 1-based position; throws when there is none.</summary>
        Default Public ReadOnly Property Item(Index As Object) As CommandBar
            Get
                If TypeOf Index Is String Then
                    Dim lBar As CommandBar = m_Bars.Find(Function(b) String.Equals(b.Name, CStr(Index), StringComparison.OrdinalIgnoreCase))
                    If lBar Is Nothing Then Throw New ArgumentException("No command bar named '" & CStr(Index) & "'.")
                    Return lBar
                End If
                Return m_Bars(CInt(Index) - 1)
            End Get
        End Property

        ''' <summary>The first control of any bar that matches; Nothing when none does.</summary>
        Public Function FindControl(Optional Type As Object = Nothing, Optional Id As Object = Nothing, Optional Tag As Object = Nothing, Optional Visible As Object = Nothing) As CommandBarControl
            Return FindControls(Type, Id, Tag, Visible).FirstOrDefault()
        End Function

        ''' <summary>All controls of all bars, popups included, that match; Nothing when none does.</summary>
        Public Function FindControls(Optional Type As Object = Nothing, Optional Id As Object = Nothing, Optional Tag As Object = Nothing, Optional Visible As Object = Nothing) As CommandBarControls
            Dim lFound As New CommandBarControls(Nothing)
            For Each lBar As CommandBar In m_Bars
                lBar.Controls.Collect(lFound, Type, Id, Tag, Visible, True)
            Next
            Return If(lFound.Count = 0, Nothing, lFound)
        End Function

        Public Function GetEnumerator() As IEnumerator Implements IEnumerable.GetEnumerator
            Return m_Bars.GetEnumerator()
        End Function
    End Class

    Public Class CommandBar
        Friend Sub New(aName As String)
            Name = aName
            Controls = New CommandBarControls(Me)
        End Sub

        Public ReadOnly Property Name As String
        Public ReadOnly Property Controls As CommandBarControls
        Public Property Enabled As Boolean = True
        Public Property Visible As Boolean = True

        Public Function FindControl(Optional Type As Object = Nothing, Optional Id As Object = Nothing, Optional Tag As Object = Nothing, Optional Visible As Object = Nothing, Optional Recursive As Object = Nothing) As CommandBarControl
            Dim lFound As New CommandBarControls(Nothing)
            Controls.Collect(lFound, Type, Id, Tag, Visible, Recursive IsNot Nothing AndAlso CBool(Recursive))
            Return lFound.FirstOrDefault()
        End Function
    End Class

    ''' <summary>The controls of a command bar or of a popup, in display order.</summary>
    Public Class CommandBarControls
        Implements IEnumerable(Of CommandBarControl)

        Private ReadOnly m_Items As New List(Of CommandBarControl)
        Private ReadOnly m_Parent As Object

        Friend Sub New(aParent As Object)
            m_Parent = aParent
        End Sub

        Public ReadOnly Property Parent As Object
            Get
                Return m_Parent
            End Get
        End Property

        Public ReadOnly Property Count As Integer
            Get
                Return m_Items.Count
            End Get
        End Property

        ''' <summary>By caption or by 1-based position.</summary>
        Default Public ReadOnly Property Item(Index As Object) As CommandBarControl
            Get
                If TypeOf Index Is String Then
                    Dim lControl As CommandBarControl = m_Items.Find(Function(c) String.Equals(c.Caption, CStr(Index), StringComparison.OrdinalIgnoreCase))
                    If lControl Is Nothing Then Throw New ArgumentException("No control with caption '" & CStr(Index) & "'.")
                    Return lControl
                End If
                Return m_Items(CInt(Index) - 1)
            End Get
        End Property

        ''' <summary>Adds a button (default) or a popup before the 1-based position Before, or at the end.</summary>
        Public Function Add(Optional Type As Object = Nothing, Optional Id As Object = Nothing, Optional Parameter As Object = Nothing, Optional Before As Object = Nothing, Optional Temporary As Object = Nothing) As CommandBarControl
            Dim lType As MsoControlType = If(Type Is Nothing, MsoControlType.msoControlButton, CType(Type, MsoControlType))
            Dim lControl As CommandBarControl
            Select Case lType
                Case MsoControlType.msoControlButton
                    lControl = New CommandBarButton()
                Case MsoControlType.msoControlPopup
                    lControl = New CommandBarPopup()
                ' Only buttons and popups can be added here; other control types that Office
                ' accepts, such as edit boxes and combo boxes, throw ArgumentException in this
                ' stub.
                Case Else
                    Throw New ArgumentException("Control type " & lType.ToString() & " is not supported.")
            End Select
            lControl.Type = lType
            lControl.Id = If(Id Is Nothing, 1, CInt(Id))
            lControl.Parameter = If(Parameter Is Nothing, "", CStr(Parameter))
            ' Temporary is only stored; this stub keeps no controls between sessions, whereas in
            ' Office a control that is not temporary stays after the application closes.
            lControl.Temporary = Temporary IsNot Nothing AndAlso CBool(Temporary)
            lControl.Parent = m_Parent
            lControl.Owner = Me
            If Before Is Nothing Then m_Items.Add(lControl) Else m_Items.Insert(CInt(Before) - 1, lControl)
            Return lControl
        End Function

        Friend Sub Remove(aControl As CommandBarControl)
            m_Items.Remove(aControl)
        End Sub

        Friend Sub Collect(aFound As CommandBarControls, aType As Object, aId As Object, aTag As Object, aVisible As Object, aRecursive As Boolean)
            For Each lControl As CommandBarControl In m_Items
                If (aType Is Nothing OrElse lControl.Type = CType(aType, MsoControlType)) AndAlso
                   (aId Is Nothing OrElse lControl.Id = CInt(aId)) AndAlso
                   (aTag Is Nothing OrElse String.Equals(lControl.Tag, CStr(aTag), StringComparison.Ordinal)) AndAlso
                   (aVisible Is Nothing OrElse Not CBool(aVisible) OrElse lControl.Visible) Then
                    aFound.m_Items.Add(lControl)
                End If
                If aRecursive AndAlso TypeOf lControl Is CommandBarPopup Then
                    DirectCast(lControl, CommandBarPopup).Controls.Collect(aFound, aType, aId, aTag, aVisible, True)
                End If
            Next
        End Sub

        Public Function GetEnumerator() As IEnumerator(Of CommandBarControl) Implements IEnumerable(Of CommandBarControl).GetEnumerator
            Return m_Items.ToList().GetEnumerator()
        End Function

        Private Function GetEnumerator1() As IEnumerator Implements IEnumerable.GetEnumerator
            Return GetEnumerator()
        End Function
    End Class

    Public MustInherit Class CommandBarControl
        Friend Owner As CommandBarControls

        Public Property Caption As String = ""
        Public Property Tag As String = ""
        Public Property BeginGroup As Boolean
        Public Property Enabled As Boolean = True
        Public Property Visible As Boolean = True
        Public Property Type As MsoControlType
        Public Property Id As Integer
        Public Property Parameter As String
        Public Property Temporary As Boolean
        Public Property Parent As Object

        ''' <summary>Removes the control from its bar or popup.</summary>
        Public Sub Delete(Optional Temporary As Object = Nothing)
            ' The Temporary argument of Delete is ignored in this stub.
            If Owner IsNot Nothing Then Owner.Remove(Me)
            Owner = Nothing
        End Sub
    End Class

    Public Delegate Sub _CommandBarButtonEvents_ClickEventHandler(Ctrl As CommandBarButton, ByRef CancelDefault As Boolean)

    Public Class CommandBarButton
        Inherits CommandBarControl

        Public Event Click As _CommandBarButtonEvents_ClickEventHandler

        Public Property FaceId As Integer

        ''' <summary>Runs the button as a click of the user does: raises Click.</summary>
        Public Sub Execute()
            ' Execute here only raises Click and discards any CancelDefault a handler sets; unlike
            ' Office, there is no OnAction macro or built-in command for it to run.
            Dim lCancelDefault As Boolean = False
            RaiseEvent Click(Me, lCancelDefault)
        End Sub
    End Class

    Public Class CommandBarPopup
        Inherits CommandBarControl

        Public Sub New()
            Controls = New CommandBarControls(Me)
        End Sub

        Public ReadOnly Property Controls As CommandBarControls
    End Class

    ''' <summary>What a workbook hands to Office for its ribbon (see Microsoft.Office.Tools.Ribbon.RibbonManager).</summary>
    Public Interface IRibbonExtensibility
    End Interface

End Namespace
