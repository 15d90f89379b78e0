''' <summary>
''' Picks one of the named colours from a drop-down list that shows a swatch and the name.
''' </summary>
Public Class CColorPicker
    Inherits UserControl

    ''' <summary>
    ''' WithEvents is needed for the Handles clauses of the two combo box handlers below.
    ''' </summary>
    Private WithEvents m_ComboBox As New ComboBox
    ''' <summary>
    ''' Starts as White, which the constructor then selects in the list.
    ''' </summary>
    Private m_Color As System.Drawing.Color = System.Drawing.Color.White

    Public Event ColorChanged(ByVal sender As Object, ByVal e As EventArgs)

    Public Sub New()
        m_ComboBox.Dock = DockStyle.Fill
        m_ComboBox.DropDownStyle = ComboBoxStyle.DropDownList
        m_ComboBox.DrawMode = DrawMode.OwnerDrawFixed
        For Each lKnownColor As KnownColor In [Enum].GetValues(GetType(KnownColor))
            Dim lColor As System.Drawing.Color = System.Drawing.Color.FromKnownColor(lKnownColor)
            ' System colours and colours that are not fully opaque, such as Transparent with A =
            ' 0, are left out.
            If Not lColor.IsSystemColor AndAlso lColor.A = 255 Then
                m_ComboBox.Items.Add(lColor)
            End If
        Next
        Controls.Add(m_ComboBox)
        ' The control is as tall as the combo box, and OnFontChanged keeps it that way.
        Height = m_ComboBox.Height
        SelectColor()
    End Sub

    ''' <summary>
    ''' The chosen colour; a colour that is not in the list is added to it.
    ''' </summary>
    Public Property Color() As System.Drawing.Color
        Get
            Return m_Color
        End Get
        Set(ByVal value As System.Drawing.Color)
            ' Setting the same colour again does nothing and raises no ColorChanged.
            If value = m_Color Then
                Exit Property
            End If
            m_Color = value
            SelectColor()
            RaiseEvent ColorChanged(Me, EventArgs.Empty)
        End Set
    End Property

    Private Sub SelectColor()
        Dim lIndex As Integer = m_ComboBox.Items.IndexOf(m_Color)
        If lIndex < 0 Then
            ' A colour not yet in the list is appended, so the list can grow beyond the known
            ' colours.
            lIndex = m_ComboBox.Items.Add(m_Color)
        End If
        ' A change of SelectedIndex made in code does not raise SelectionChangeCommitted, so this
        ' does not loop back into the Color setter.
        m_ComboBox.SelectedIndex = lIndex
    End Sub

    Private Sub m_ComboBox_SelectionChangeCommitted(ByVal sender As Object, ByVal e As EventArgs) Handles m_ComboBox.SelectionChangeCommitted
        If m_ComboBox.SelectedItem IsNot Nothing Then
            ' The user's pick goes through the Color property, so ColorChanged is raised.
            Color = DirectCast(m_ComboBox.SelectedItem, System.Drawing.Color)
        End If
    End Sub

    Private Sub m_ComboBox_DrawItem(ByVal sender As Object, ByVal e As DrawItemEventArgs) Handles m_ComboBox.DrawItem
        e.DrawBackground()
        ' Index is -1 when no item is drawn; then only the background and the focus rectangle are
        ' painted.
        If e.Index >= 0 Then
            Dim lColor As System.Drawing.Color = DirectCast(m_ComboBox.Items(e.Index), System.Drawing.Color)
            ' A swatch 26 pixels wide, inset 2 pixels from the item's top-left corner, with the
            ' name drawn 5 pixels to its right.
            Dim lBox As New Rectangle(e.Bounds.X + 2, e.Bounds.Y + 2, 26, e.Bounds.Height - 5)
            Using lBrush As New SolidBrush(lColor)
                e.Graphics.FillRectangle(lBrush, lBox)
            End Using
            e.Graphics.DrawRectangle(Pens.Black, lBox)
            TextRenderer.DrawText(e.Graphics, lColor.Name, e.Font, New Point(lBox.Right + 5, e.Bounds.Y + 1), e.ForeColor)
        End If
        e.DrawFocusRectangle()
    End Sub

    Protected Overrides Sub OnFontChanged(ByVal e As EventArgs)
        MyBase.OnFontChanged(e)
        m_ComboBox.Font = Font
        ' A new font can change the combo box height, so the control height follows it.
        Height = m_ComboBox.Height
    End Sub

End Class
