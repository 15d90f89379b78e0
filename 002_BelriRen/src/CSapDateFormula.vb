''' <summary>
''' Writes the =SAPDate formula for a sheet code name and matrix name. BuildFormula always separates
''' the arguments with a comma, while BuildFormulaForSearch uses the current culture's list
''' separator, such as a semicolon.
''' </summary>
Friend Class CSapDateFormula
    Inherits CSapFormula

#Region " Members "

    Public SheetCodeName As String
    Public MatrixName As String

#End Region

#Region " Public Methods "

    Public Overrides Function BuildFormula() As String
        Return "=SAPDate(""" + Me.SheetCodeName + """,""" + Me.MatrixName + """)"
    End Function

    Public Function BuildFormulaForSearch() As String
        Return "=SAPDate(""" + Me.SheetCodeName + """" + Globalization.CultureInfo.CurrentCulture.TextInfo.ListSeparator + """" + Me.MatrixName + """)"
    End Function

#End Region

#Region " Private Methods "

#End Region

End Class
