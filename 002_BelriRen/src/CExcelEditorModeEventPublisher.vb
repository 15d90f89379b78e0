Imports Excel = Microsoft.Office.Interop.Excel

''' <summary>
''' Tells whether Excel is editing a cell, when the workbook must not be changed.
''' </summary>
Friend Class CExcelEditorModeEventPublisher
    Implements IDisposable

    Private m_Application As Excel.Application

    Public Sub New(ByVal aApplication As Excel.Application)
        If aApplication Is Nothing Then
            Throw New ArgumentNullException("aApplication", "Parameter aApplication is nothing.")
        End If
        m_Application = aApplication
    End Sub

    ''' <summary>
    ''' True while a cell is in edit mode: Excel then refuses to change Application.Interactive.
    ''' </summary>
    Public ReadOnly Property IsExcelInEditMode() As Boolean
        Get
            If m_Application Is Nothing Then
                Return False
            End If
            Try
                m_Application.Interactive = m_Application.Interactive
                Return False
            Catch ex As System.Runtime.InteropServices.COMException
                Return True
            End Try
        End Get
    End Property

    Public Sub Dispose() Implements IDisposable.Dispose
        m_Application = Nothing
    End Sub

End Class
