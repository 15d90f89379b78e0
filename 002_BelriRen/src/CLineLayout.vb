' Keeps the width of each used column, or the height of each used row, of one worksheet. A hidden
' line is represented by a size of 0.1, so that its real size can be stored and restored later.
' Call Initialize first, then Hide and UnHide with 1-based indexes, then Commit. Commit writes the
' sizes to the sheet and saves them in the workbook's line layouts under the sheet's code name,
' and Initialize reads that saved layout back.
Option Strict On
Friend Class CLineLayout

    Private ReadOnly m_Data As New List(Of CData)
    Private m_Worksheet As Microsoft.Office.Interop.Excel.Worksheet
    Private m_IsColumn As Boolean

    Private Class CData
        Public Size As Double
        Public IsHidden As Boolean
    End Class

    Friend Sub Initialize(ByVal aWorksheet As Microsoft.Office.Interop.Excel.Worksheet, ByVal aIsColumn As Boolean)

        If aWorksheet Is Nothing Then
            Throw New ArgumentNullException("aWorksheet", "Parameter aWorksheet is nothing.")
        End If

        ' Read in all data from the sheet
        Dim l_newHeight As Integer
        Dim l_values() As Double
        m_IsColumn = aIsColumn
        m_Worksheet = aWorksheet


        If aIsColumn Then
            l_newHeight = m_Worksheet.UsedRange.Columns.Count
            l_values = Globals.ThisWorkbook.LineLayouts.GetColumnLineLayout(m_Worksheet.GetCodeName)
        Else
            l_newHeight = m_Worksheet.UsedRange.Rows.Count
            l_values = Globals.ThisWorkbook.LineLayouts.GetRowLineLayout(m_Worksheet.GetCodeName)
        End If

        m_Data.Capacity = l_newHeight

        For l_counter As Integer = 0 To l_newHeight - 1

            Dim l_data As New CData

            ' Get the data
            If aIsColumn Then
                l_data.Size = CDbl(m_Worksheet.ColumnValues(l_counter + 1).ColumnWidth)
            Else
                l_data.Size = CDbl(m_Worksheet.RowValues(l_counter + 1).RowHeight)
            End If
            ' A size above 0 and below 0.3 is treated as this class's own hiding. A size of 0 is
            ' Excel's own hidden state and counts as not hidden.
            l_data.IsHidden = (l_data.Size < 0.3 AndAlso l_data.Size > 0)

            ' Add to the list
            m_Data.Add(l_data)
        Next

        ' Update the sizes with the stored line layout
        If Not l_values Is Nothing Then
            For l_counter As Integer = 0 To l_values.Length - 1
                If l_counter >= m_Data.Count Then
                    Exit For
                End If
                ' A line hidden by the 0.1 marker no longer shows its real size, so the saved
                ' value replaces it. Saved zeros and saved entries beyond the current line count
                ' are ignored.
                If l_values(l_counter) <> 0 AndAlso m_Data(l_counter).IsHidden Then
                    m_Data(l_counter).Size = l_values(l_counter)
                End If
            Next l_counter
        End If

    End Sub

    ''' <summary>
    ''' Applies each entry to the sheet, then saves every entry's size, so that hidden lines keep
    ''' their real size in the stored layout for the next Initialize.
    ''' </summary>
    Friend Sub Commit()

        Dim l_sizes() As Double

        For l_counter As Integer = 0 To m_Data.Count - 1
            Dim l_object As Microsoft.Office.Interop.Excel.Range
            If m_IsColumn Then
                l_object = m_Worksheet.ColumnValues(l_counter + 1)
            Else
                l_object = m_Worksheet.RowValues(l_counter + 1)
            End If
            ' A hidden entry gets the 0.1 marker. If Excel has the line at size 0, the line is
            ' shown first, resized, and then hidden again.
            If m_Data(l_counter).IsHidden Then
                If m_IsColumn Then
                    If CDbl(l_object.ColumnWidth) = 0 Then
                        l_object.Hidden = False
                        l_object.ColumnWidth = 0.1
                        l_object.Hidden = True
                    Else
                        l_object.ColumnWidth = 0.1
                    End If
                Else
                    If CDbl(l_object.RowHeight) = 0 Then
                        l_object.Hidden = False
                        l_object.RowHeight = 0.1
                        l_object.Hidden = True
                    Else
                        l_object.RowHeight = 0.1
                    End If
                End If
            Else
                ' A visible entry gets its stored size. A line at size 0 is shown only while it is
                ' being sized; if it has no stored size, it is auto-fitted and the fitted size is
                ' kept.
                If m_IsColumn Then
                    If CDbl(l_object.ColumnWidth) = 0 Then
                        l_object.Hidden = False
                        If m_Data(l_counter).Size = 0 Then
                            l_object.EntireColumn.AutoFit()
                            m_Data(l_counter).Size = CDbl(l_object.ColumnWidth)
                        Else
                            l_object.ColumnWidth = m_Data(l_counter).Size
                        End If
                        l_object.Hidden = True

                    Else
                        l_object.ColumnWidth = m_Data(l_counter).Size
                    End If
                Else
                    If CDbl(l_object.RowHeight) = 0 Then
                        l_object.Hidden = False
                        If m_Data(l_counter).Size = 0 Then
                            l_object.EntireRow.AutoFit()
                            m_Data(l_counter).Size = CDbl(l_object.RowHeight)
                        Else
                            l_object.RowHeight = m_Data(l_counter).Size
                        End If
                        l_object.Hidden = True
                    Else
                        l_object.RowHeight = m_Data(l_counter).Size
                    End If
                End If
            End If

        Next l_counter

        ' Store the line layout
        l_sizes = (From p As CData In m_Data Select p.Size).ToArray
        If m_IsColumn Then
            Globals.ThisWorkbook.LineLayouts.SetColumnLineLayout(m_Worksheet.GetCodeName, l_sizes)
        Else
            Globals.ThisWorkbook.LineLayouts.SetRowLineLayout(m_Worksheet.GetCodeName, l_sizes)
        End If
    End Sub
    ''' <summary>
    ''' Only clears the flag; the stored size is written to the sheet by Commit.
    ''' </summary>
    Friend Sub UnHide(ByVal aIndex As Integer)
        m_Data(aIndex - 1).IsHidden = False
    End Sub

    ''' <summary>
    ''' When the entry has no known size, its real size is read by showing the line briefly. The 0.1
    ''' marker itself is written later by Commit.
    ''' </summary>
    Friend Sub Hide(ByVal aIndex As Integer)
        Dim l_index As Integer = aIndex - 1
        If Not m_Data(l_index).IsHidden Then
            m_Data(l_index).IsHidden = True
            If m_Data(l_index).Size = 0 Then
                ' Determine the current size
                If m_IsColumn Then
                    With m_Worksheet.ColumnValues(l_index + 1)
                        .Hidden = False
                        m_Data(l_index).Size = CDbl(.ColumnWidth)
                        .Hidden = True
                    End With
                Else
                    With m_Worksheet.RowValues(l_index + 1)
                        .Hidden = False
                        m_Data(l_index).Size = CDbl(.RowHeight)
                        .Hidden = True
                    End With
                End If
            End If
        End If
    End Sub


End Class
