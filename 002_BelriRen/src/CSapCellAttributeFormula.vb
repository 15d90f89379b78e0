''' <summary>
''' Builds the text of an Excel formula that calls SAPCellAttribute; callers set the public fields
''' first and then call BuildFormula.
''' </summary>
Friend Class CSapCellAttributeFormula
    Inherits CSapFormula

    Public AspectId As String
    Public CharId As String
    Public HierId As String
    Public Address As String
    Public NumberOfDependencies As Integer
    Public Dependencies As String


    Public Overrides Function BuildFormula() As String
        ' AspectId, CharId and HierId are wrapped in double quotes, while Address and Dependencies
        ' go in as written; for example "A","C","H", B2, 1, C3 gives
        ' =SAPCellAttribute("A","C","H",B2,1,C3).
        Dim LSb As String = "=SAPCellAttribute(" &
        """" & AspectId & """," &
        """" & CharId & """," &
        """" & HierId & """," &
        Address & "," &
        NumberOfDependencies.ToString(Globalization.CultureInfo.InvariantCulture) & "," &
        Dependencies & ")"

        Return LSb
    End Function
End Class
