''' <summary>
''' Abstract generic base that holds the sheet code name and matrix name which derived classes
''' combine into a name in BuildName. The constructor with arguments rejects empty values, but the
''' parameterless constructor and the setters accept anything.
''' </summary>
Friend MustInherit Class CSapName(Of TType)
    Private m_SheetCodeName As String
    Private m_MatrixName As String


    ''' <summary>String used to Build the Name</summary>
    Public MustOverride Function BuildName() As String

    ''' <summary>
    ''' Default constructor
    ''' </summary>
    Public Sub New()
    End Sub
    Public Sub New(ByVal aSheetCodeName As String,
                   ByVal aMatrixName As String)
        ' Both Nothing and the empty string raise ArgumentNullException here, not
        ' ArgumentException.
        If String.IsNullOrEmpty(aSheetCodeName) Then
            Throw New ArgumentNullException("aSheetCodeName", "Parameter aSheetCodeName is empty string or nothing")
        End If
        If String.IsNullOrEmpty(aMatrixName) Then
            Throw New ArgumentNullException("aMatrixName", "Parameter aMatrixName is empty string or nothing")
        End If

        ' Set the SheetCodeName
        m_SheetCodeName = aSheetCodeName

        'Set the MatrixName
        m_MatrixName = aMatrixName

    End Sub


    Public Property SheetCodeName As String
        Get
            Return m_SheetCodeName
        End Get
        Set(value As String)
            m_SheetCodeName = value
        End Set
    End Property

    Public Property MatrixName As String
        Get
            Return m_MatrixName
        End Get
        Set(value As String)
            m_MatrixName = value
        End Set
    End Property


End Class
