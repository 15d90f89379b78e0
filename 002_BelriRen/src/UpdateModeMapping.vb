Imports SAPConsBase

''' <summary>
''' Maps an update mode to the suffix of its text id ("UM" &amp; suffix).
''' </summary>
Friend NotInheritable Class UpdateModeMapping

    Private Sub New()
    End Sub

    ''' <summary>
    ''' The suffix is the 1-based position of the mode's lowest bit, e.g. ValueUpdate (1) gives "1".
    ''' </summary>
    Public Shared Function MapToString(ByVal aUpdateMode As UpdateModeType) As String
        Dim lValue As Integer = CInt(aUpdateMode)
        Dim lPosition As Integer = 0
        Do While lValue <> 0
            lPosition += 1
            If (lValue And 1) <> 0 Then Exit Do
            lValue >>= 1
        Loop
        Return lPosition.ToString(Globalization.CultureInfo.InvariantCulture)
    End Function

End Class
