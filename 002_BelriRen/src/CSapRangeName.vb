Imports System.Windows.Forms

Friend Class CSapRangeName
    Inherits CSapName(Of CSapRangeName)

    Private m_CharId As String

    Public Sub New()
        ' Call Base
        MyBase.New()
    End Sub

    Public Sub New(ByVal aCharId As String,
                    ByVal aSheetCodeName As String,
                   ByVal aMatrixName As String)
        ' Call Base
        MyBase.New(aSheetCodeName:=aSheetCodeName,
                   aMatrixName:=aMatrixName)

        If String.IsNullOrEmpty(aCharId) Then
            Throw New ArgumentNullException("aCharId", "Parameter aCharId is empty string or nothing")
        End If

        m_CharId = aCharId

    End Sub

    Public Property CharId As String
        Get
            Return m_CharId
        End Get
        Set(value As String)
            m_CharId = value
        End Set
    End Property

    Public Overrides Function BuildName() As String
        ' "/" becomes "ii" so the name holds no slash. ParseName repeats this replacement to match
        ' CharIds, so both must change together. Example: CharId "A/B", sheet "Sheet1", matrix
        ' "M1" gives "SAPRangeAiiB_Sheet1_M1".
        Dim LCharIdCleaned As String = m_CharId.Replace("/", "ii")  '<< See the same operation in ParseName >>

        Dim LObjName As String = "SAPRange" & LCharIdCleaned & "_" & Me.SheetCodeName & "_" & Me.MatrixName

        Return LObjName
    End Function

    ''' <summary>
    ''' Parse a string and return the corresponding Object
    ''' </summary>    
    ''' <returns>new instance of CSapRangeName</returns>
    Public Shared Function ParseName(ByVal aRangeName As String) As CSapRangeName
        If Not IsValidName(aRangeName) Then
            Throw New CSapWorkbookException("Wrong CSapRangeName format.", MessageBoxIcon.Error)
        End If

        Dim LCharId As String = Nothing
        Dim LIndex_End_CharId As Integer

        ' Find the CharId
        Dim LIndex_Start As Integer = 0
        ' The CharId is found by prefix match against the known CharIds, not by splitting at "_",
        ' since a CharId may itself hold underscores. The first match wins, so order matters when
        ' one cleaned id plus "_" is a prefix of another.
        For Each sItemCharId As String In Globals.ThisWorkbook.MatrixHeaders.GetCharIds
            Dim LCharIdCleaned As String = sItemCharId.Replace("/", "ii") & "_"  '<< See the same operation in BuildName >>
            If aRangeName.StartsWith("SAPRange" & LCharIdCleaned, StringComparison.InvariantCulture) Then
                LCharId = sItemCharId
                LIndex_Start = "SAPRange".Length + LCharIdCleaned.Length
                Exit For
            End If
        Next
        If LCharId Is Nothing Then
            Throw New CSapWorkbookException("Cannot identify the CharId within the following Range '" & aRangeName & "'.", MessageBoxIcon.Error)
        End If

        ' Get the SheetCodeName 
        LIndex_End_CharId = aRangeName.IndexOf("_"c, LIndex_Start) - LIndex_Start  ' Find the index of the underscore between CharId and SheetCodeName
        Dim LSheetCodeName As String = aRangeName.Substring(LIndex_Start, LIndex_End_CharId)


        LIndex_Start = LIndex_Start + LIndex_End_CharId + 1 ' Starting index is one after the ending index of SheetCodeName
        Dim LMatrixName As String = aRangeName.Substring(LIndex_Start)

        ' Return the new instance
        Return New CSapRangeName(LCharId, LSheetCodeName, LMatrixName)
    End Function

    ''' <summary>
    ''' Checks only the shape of the name. It does not check that the CharId is known; ParseName
    ''' does that.
    ''' </summary>
    Public Shared Function IsValidName(ByVal aNameStr As String) As Boolean
        ' Check null or empty
        If String.IsNullOrEmpty(aNameStr) Then
            Return False
        End If

        ' The prefix test here ignores case, but ParseName matches case-sensitively, so a name
        ' passing here can still fail to parse.
        If Not aNameStr.StartsWith("SAPRange", StringComparison.InvariantCultureIgnoreCase) Then
            Return False
        End If

        ' Check the minimum length 
        If aNameStr.Count(Function(c As Char) c = "_"c) < 2 Then ' Check numbers of underscore other SheetCodeName and MatrixName
            Return False
        End If
        ' Check it does not contain empty or missing value
        Dim LIndex_LastSep As Integer = aNameStr.LastIndexOf("_"c)
        If LIndex_LastSep = "SAPRange__".Length Then ' empty CharId
            Return False
        End If
        If LIndex_LastSep = aNameStr.Length - 1 Then ' empty MatrixName
            Return False
        End If

        Return True
    End Function


End Class
