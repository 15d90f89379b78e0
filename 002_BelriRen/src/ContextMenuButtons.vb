''' <summary>
''' Keeps a context menu button referenced, so that its Click handler stays connected.
''' </summary>
Friend Class ContextMenuButtons
    Public WithEvents MenuButton As Office.CommandBarButton

    Public Sub New(ByVal aMenuButton As Office.CommandBarButton)
        MenuButton = aMenuButton
    End Sub

End Class
