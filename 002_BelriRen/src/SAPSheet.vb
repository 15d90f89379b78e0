''' <summary>
''' Host item of the worksheet with the code name SAPSheet, held by Globals.SAPSheet.
''' </summary>
Partial Public NotInheritable Class SAPSheet
End Class
