' Keeps one process-wide instance holding the home workbook and a shared workbook comparer.
' Instance uses double-checked locking on m_Lock, so concurrent first calls create only one
' object. IsHomeWorkbook compares a workbook with the stored one through the comparer.
Option Explicit On
Option Infer Off
Option Strict On

Imports Microsoft.Office.Interop
Imports SAPConsBase.Extensions.StringExtensions

Friend Class Singleton
    Private Shared m_Instance As Singleton
    Private Shared ReadOnly m_Lock As New Object
    ''' <summary>
    ''' Shared, so every caller of WorkbookEqualityComparer gets the same comparer that
    ''' IsHomeWorkbook uses.
    ''' </summary>
    Private Shared ReadOnly m_WorkbookEqualityComparer As CWorkbookEqualityComparer = New CWorkbookEqualityComparer
    Private m_HomeWorkbook As Excel.Workbook

    Private Sub New()
    End Sub

    Public Shared ReadOnly Property Instance() As Singleton
        Get
            If m_Instance Is Nothing Then
                SyncLock m_Lock
                    If m_Instance Is Nothing Then
                        m_Instance = New Singleton()
                    End If
                End SyncLock
            End If
            Return m_Instance
        End Get
    End Property

    ''' <summary>Gets the Workbook equality comparer.
    ''' </summary>
    ''' <value>Workbook equality comparer.</value>
    Public ReadOnly Property WorkbookEqualityComparer() As CWorkbookEqualityComparer
        Get
            Return m_WorkbookEqualityComparer
        End Get
    End Property

    ''' <summary>Gets and sets the SAP Home Workbook object.
    ''' </summary>
    ''' <value>Home Excel Workbook.</value>
    Public Property HomeWorkbook() As Excel.Workbook
        Get
            Return m_HomeWorkbook
        End Get
        Set(ByVal value As Excel.Workbook)
            ' Nothing is accepted, and it makes IsHomeWorkbook return False for every workbook.
            m_HomeWorkbook = value
        End Set
    End Property

    Public Function IsHomeWorkbook(ByVal aWorkbook As Excel.Workbook) As Boolean
        If HomeWorkbook Is Nothing Then
            Return False
        Else
            Return m_WorkbookEqualityComparer.Equals(HomeWorkbook, aWorkbook)
        End If
    End Function
End Class
