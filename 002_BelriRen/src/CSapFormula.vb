''' <summary>
''' Base type whose subclasses each produce their worksheet formula text through BuildFormula.
''' </summary>
Friend MustInherit Class CSapFormula

#Region " Members "

#End Region

#Region " Public Methods "

    Public MustOverride Function BuildFormula() As String

#End Region

#Region " Private Methods "

#End Region
End Class
