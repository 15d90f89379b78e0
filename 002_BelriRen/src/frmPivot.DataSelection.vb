Imports SAPConsBase

Partial Class frmPivot

    ''' <summary>
    ''' The read for aspects with the mass interface. One request covers every line of the cross
    ''' product of the multi-valued characteristics; the server leaves out the lines without data,
    ''' and only the lines it returns become records.
    ''' </summary>
    Private Sub DataSelectionNew(aRecordset As ADODB.Recordset)
        If aRecordset Is Nothing Then
            Throw New ArgumentNullException("aRecordset", "Parameter aRecordset is Nothing.")
        End If

        Dim lMulti As List(Of CPivotChar) = m_PivotData.Where(Function(p) p.Values.Count > 1).ToList()
        ' Repetitions of a characteristic = product of the value counts of the later ones, so the
        ' last one changes fastest, as in DataSelectionOld.
        Dim lLines As Integer = 1
        For i As Integer = lMulti.Count - 1 To 0 Step -1
            lMulti(i).Repetitions = lLines
            lLines *= lMulti(i).Values.Count
        Next
        Dim lValueOf As Func(Of CPivotChar, Integer, CPivotValue) = Function(aChar, aLine) If(aChar.Values.Count > 1, aChar.Values((aLine \ aChar.Repetitions) Mod aChar.Values.Count), aChar.Values(0))

        m_Log.Debug("PVT: About to create mass data request vector for " & lLines.ToString(Globalization.CultureInfo.InvariantCulture) & " lines")
        Dim lDataVector As New List(Of CVector)
        For Each lChar As CPivotChar In m_PivotData
            If lChar.Values.Count > 1 Then
                For lLine As Integer = 0 To lLines - 1
                    lDataVector.Add(New CVector With {.CharId = lChar.CharId, .ValueId = lValueOf(lChar, lLine).ValueId, .Direction = DirectionType.Display})
                Next
            Else
                lDataVector.Add(New CVector With {.CharId = lChar.CharId, .ValueId = lChar.Values(0).ValueId, .Direction = DirectionType.Hidden})
            End If
        Next

        Dim lResult As CGetDataResult = Globals.ThisWorkbook.SAPConnection.GetData(m_AspectId, m_OptionsData.SignHandling, True, lDataVector)
        m_Log.Debug("PVT: Called R/3, copying data to database")

        For Each lData As CDataInstance In lResult.Data
            aRecordset.AddNew()
            For Each lChar As CPivotChar In m_PivotData
                Dim lValue As CPivotValue = lValueOf(lChar, lData.Column)
                aRecordset.Fields(lChar.CharId.Replace("/", "ii")).Value = lValue.ValueId & " - " & If(lChar.Values.Count > 1, lValue.ValueDesc, lChar.ValueDesc)
            Next
            aRecordset.Fields("PivotData").Value = lData.Value / 10 ^ lData.DecimalPlaces
            aRecordset.Update()
        Next lData

        m_Log.Debug("PVT: Done with database")

        SaveDefinition()
    End Sub

End Class
