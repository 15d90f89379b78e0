Partial Friend NotInheritable Class ThisRibbonCollection
    Inherits Microsoft.Office.Tools.Ribbon.RibbonCollectionBase

    ''' <summary>
    ''' The ribbon factory is passed on unchanged to the base ribbon collection.
    ''' </summary>
    Friend Sub New(ByVal factory As Microsoft.Office.Tools.Ribbon.RibbonFactory)
        MyBase.New(factory)
    End Sub
End Class

Partial Class ThisRibbonCollection

    <System.Diagnostics.DebuggerNonUserCode()> _
    Friend ReadOnly Property SAPRibbon() As SAPRibbon
        Get
            ' Returns the collection's SAPRibbon instance, whose controls ThisWorkbook labels and
            ' gives images through Globals.Ribbons.SAPRibbon.
            Return Me.GetRibbon(Of SAPRibbon)()
        End Get
    End Property
End Class
