' Holds shared references to the workbook, the SAPSheet, the Excel factory and the ribbon
' collection for the rest of the program. Each of the three settable properties accepts a value
' only while it is unset, so each can be assigned once. The ribbon collection is built from the
' factory on first read, so Factory must be set before Ribbons is used.
<System.Diagnostics.DebuggerNonUserCode()>
<System.CodeDom.Compiler.GeneratedCode("Microsoft.VisualStudio.Tools.Office.ProgrammingModel.dll", "17.0.0.0")>
Partial Friend NotInheritable Class Globals

    Shared _factory As Microsoft.Office.Tools.Excel.Factory
    Shared _ThisWorkbook As ThisWorkbook
    Shared _SAPSheet As SAPSheet
    Shared _ThisRibbonCollection As ThisRibbonCollection

    Private Sub New()
    End Sub

    Friend Shared Property SAPSheet() As SAPSheet
        Get
            Return _SAPSheet
        End Get
        Set(value As SAPSheet)
            ' Any assignment after the first throws, even of the same object. Assigning Nothing
            ' leaves the property unset, so a later assignment still succeeds.
            If _SAPSheet Is Nothing Then
                _SAPSheet = value
            Else
                Throw New System.NotSupportedException()
            End If
        End Set
    End Property

    Friend Shared Property ThisWorkbook() As ThisWorkbook
        Get
            Return _ThisWorkbook
        End Get
        Set(value As ThisWorkbook)
            If _ThisWorkbook Is Nothing Then
                _ThisWorkbook = value
            Else
                Throw New System.NotSupportedException()
            End If
        End Set
    End Property

    Friend Shared Property Factory() As Microsoft.Office.Tools.Excel.Factory
        Get
            Return _factory
        End Get
        Set(value As Microsoft.Office.Tools.Excel.Factory)
            If _factory Is Nothing Then
                _factory = value
            Else
                Throw New System.NotSupportedException()
            End If
        End Set
    End Property

    Friend Shared ReadOnly Property Ribbons() As ThisRibbonCollection
        Get
            ' Built once on first access and reused afterwards, without locking.
            If Globals._ThisRibbonCollection Is Nothing Then
                Globals._ThisRibbonCollection = New ThisRibbonCollection(_factory.GetRibbonFactory)
            End If
            Return Globals._ThisRibbonCollection
        End Get
    End Property
End Class
