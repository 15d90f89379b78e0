Imports Xunit

Public Class SapFormulaTests
    <Fact>
    Public Sub CellAttributeFormulaQuotesIdsAndKeepsReferences()
        Dim f As New BelriRen.CSapCellAttributeFormula With {
            .AspectId = "CS", .CharId = "COMPANY", .HierId = "CITY",
            .Address = "B2", .NumberOfDependencies = 1, .Dependencies = "C3"}
        ' String ids are written inside doubled quotes, while the cell address and the dependency
        ' stay bare references, as the expected text shows.
        Assert.Equal("=SAPCellAttribute(""CS"",""COMPANY"",""CITY"",B2,1,C3)", f.BuildFormula())
    End Sub
End Class
