Imports SAPConsBase
Imports SAPConsBase.Configuration
Imports System.Text
Imports System.Security.Cryptography

Module Declaration
    'max depth of the ALV tree
    Friend Const MAX_DEPTH As Integer = 8
    ''' <summary>The tool tip of the dialog that shows the program texts.</summary>
    Friend SetToolTip As ToolTip
    ''' <summary>
    ''' Retrieve 1 text from the sap system
    ''' </summary>
    ''' <param name="aTextID">Text id</param>
    ''' <param name="aTextConfigSection">SAPConsBase.Configuration.CTextConfigSection. Optional. Nothing if undefined</param>
    ''' <returns>corresponding text; default value = aTextID + ": TEXT_NOT_FOUND"</returns>
    ''' <remarks>
    ''' default texts are stored in textconfigsection 'WorkbookTextDefault'
    ''' </remarks>
    Friend Function R3Text(ByVal aTextID As String, Optional ByVal aTextConfigSection As CTextConfigSection = Nothing) As String
        Dim lSapText As String = aTextID + ": TEXT_NOT_FOUND"
        Dim lDefaultFoundText As String = lSapText

        'retrieve texts only if connected to R3
        If (Globals.ThisWorkbook.IsConnected) Then
            lSapText = Globals.ThisWorkbook.SAPConnection.GetProgramText(aTextID)
        End If
        If (lSapText.CompareTo(lDefaultFoundText) = 0) Then
            'text not found in sap connection, get value in backup
            lSapText = TxtBackup.TextBackup(aTextID, aTextConfigSection)
        End If
        'return text
        Return lSapText
    End Function

    ''' <summary>
    ''' Retrieve the first text found in R3 text params array
    ''' </summary>
    ''' <param name="aTextConfigSection">optional: textconfisection. Nothing if undefined</param>
    ''' <param name="aTextIds">array of textids. Cannot be nothing or empty</param>
    ''' <returns>a string composed as textids are found in R3. For texts not found in sap tables,
    ''' the textconfigsection is searched to retrieve the text. The textparam array can be empty (no text parameters used)</returns>
    Friend Function R3Text(ByVal aTextConfigSection As CTextConfigSection, ParamArray aTextIds() As String) As String
        'used to built greate string
        Static sTextBuilder As StringBuilder = New StringBuilder()

        Dim lReturn As String
        Dim lSapText As String
        Dim lTextFound As String

        'empty stringbuilder
        sTextBuilder.Length = 0

        For Each lReturn In aTextIds
            'default value to verify if text is found in sap table
            lTextFound = lReturn + ": TEXT_NOT_FOUND"
            lSapText = lTextFound

            If (Globals.ThisWorkbook.IsConnected) Then
                lSapText = Globals.ThisWorkbook.SAPConnection.GetProgramText(lReturn)
            End If

            If (lSapText.CompareTo(lTextFound) = 0) Then
                'text not found in sap connection, get value in backup config. section
                If (aTextIds.Length <= 1) Then
                    'retrieve text if if is uniquetext
                    lSapText = TxtBackup.TextBackup(lReturn, aTextConfigSection)
                Else
                    lSapText = String.Empty
                End If
            End If
            If Not String.IsNullOrEmpty(lSapText) Then
                'add separator
                If (sTextBuilder.Length > 0) Then
                    sTextBuilder.Append(" ")
                End If
                'add text
                sTextBuilder.Append(lSapText)
            End If
        Next

        If (sTextBuilder.Length = 0) AndAlso (aTextIds.Length > 0) Then
            sTextBuilder.Append(aTextIds(0))
            sTextBuilder.Append(": TEXT_NOT_FOUND")
        End If

        'return text(s)
        Return sTextBuilder.ToString()
    End Function

    Friend Function Scramble(ByVal aPlainPassword As String) As String
        If String.IsNullOrEmpty(aPlainPassword) Then
            Return String.Empty
        End If

        'lowercase letter a and z
        Dim lLower_a As Integer = Convert.ToInt32("a"c)
        Dim lLower_z As Integer = Convert.ToInt32("z"c)
        'uppercase letter A and Z
        Dim lUpper_a As Integer = Convert.ToInt32("A"c)
        Dim lUpper_z As Integer = Convert.ToInt32("Z"c)
        'middle letters
        Dim lLower_m As Integer = Convert.ToInt32("m"c)
        Dim lUpper_m As Integer = Convert.ToInt32("M"c)

        Dim characters As Char() = aPlainPassword.ToCharArray()

        Dim i As Integer
        Dim iChar As Integer

        For i = 0 To characters.Length - 1
            iChar = Convert.ToInt32(characters(i))

            If iChar >= lLower_a AndAlso iChar <= lLower_z Then
                If iChar > lLower_m Then
                    iChar -= 13
                Else
                    iChar += 13
                End If
            ElseIf iChar >= lUpper_a AndAlso iChar <= lUpper_z Then
                If iChar > lUpper_m Then
                    iChar -= 13
                Else
                    iChar += 13
                End If
            End If

            characters(i) = Convert.ToChar(iChar)
        Next

        Return New String(characters)
    End Function

    Friend Function GetHashSHA1(ByVal aPlainPassword As String) As String
        Dim lSha1 As SHA1 = SHA1.Create()
        Dim lBytePassword As Byte() = ASCIIEncoding.ASCII.GetBytes(aPlainPassword)
        Dim lBytePasswordHash As Byte() = lSha1.ComputeHash(lBytePassword)
        Dim sb As StringBuilder = New StringBuilder()

        For i As Integer = 0 To lBytePasswordHash.Length - 1
            sb.Append(lBytePasswordHash(i).ToString("X2"))
        Next

        Return sb.ToString()
    End Function

    ''' <summary>
    ''' Retrieve 1 message text from the sap system
    ''' </summary>
    ''' <param name="aStringID">message string id</param>
    ''' <returns>corresponding text; default value = aStringID</returns>
    Friend Function R3Message(ByVal aStringID As String, Optional ByVal aParam1 As String = Nothing, _
                             Optional ByVal aParam2 As String = Nothing, Optional ByVal aParam3 As String = Nothing) As String

        Dim lText As String = R3Text(aStringID)

        'if text is not found in sap connection, then return message id
        If (lText.EndsWith("TEXT_NOT_FOUND", StringComparison.InvariantCulture)) Then
            Return aStringID
        End If

        'replace parameters only if not nothing
        If Not (aParam3 Is Nothing) Then
            lText = lText.Replace("&3", aParam3)
        End If
        'replace parameters only if not nothing
        If Not (aParam2 Is Nothing) Then
            lText = lText.Replace("&2", aParam2)
        End If
        'replace parameters only if not nothing
        If Not (aParam1 Is Nothing) Then
            lText = lText.Replace("&1", aParam1)
            lText = lText.Replace("&", aParam1)
        End If

        Return lText
    End Function

    ''' <summary>
    ''' Characters not allowed in excel sheetname: ':' '\' '/' '?' '*' '[' ']' should be replaced.
    ''' </summary>
    ''' <param name="aSheetName">String to modify</param>
    ''' <remarks>
    ''' replacement rules applied are the following: ':' ->'-'
    ''' </remarks>
    Friend Sub MakeGoodSheetname(ByRef aSheetName As StringBuilder)
        If Not aSheetName Is Nothing AndAlso (aSheetName.Length <> 0) Then
            aSheetName = aSheetName.Replace(":"c, "-"c)
            aSheetName = aSheetName.Replace(":"c, "-"c)
            aSheetName = aSheetName.Replace("/"c, "-"c)
            aSheetName = aSheetName.Replace("\"c, "-"c)
            aSheetName = aSheetName.Replace("?"c, " "c)
            aSheetName = aSheetName.Replace("*"c, " "c)
            aSheetName = aSheetName.Replace("["c, "("c)
            aSheetName = aSheetName.Replace("]"c, ")"c)
        End If
    End Sub

    Friend Sub ExportR3Texts()
        Dim aTextID As String
        Dim lCharTextID1 As Integer = Convert.ToInt32("9"c)
        Dim lCharTextID2 As Integer = Convert.ToInt32("0"c)
        Dim lCharTextID3 As Integer = Convert.ToInt32("0"c)
        Dim lSapText As String

        Using lStreamWriter As IO.StreamWriter = New IO.StreamWriter("c:\exceltext.txt")
            Do
                aTextID = Convert.ToChar(lCharTextID1) & Convert.ToChar(lCharTextID2) & Convert.ToChar(lCharTextID3)
                lSapText = R3Text(aTextID)

                If (String.Compare(lSapText, aTextID + ": TEXT_NOT_FOUND", StringComparison.InvariantCulture) <> 0) Then
                    lStreamWriter.WriteLine(lSapText)
                End If
            Loop While (Not inc(lCharTextID3) OrElse Not inc(lCharTextID2) OrElse Not inc(lCharTextID1))
            lStreamWriter.Flush()
        End Using
    End Sub

    Private Function inc(ByRef aChar As Integer) As Boolean
        Dim lNewLetter As Boolean = False

        If aChar = Convert.ToInt32("9"c) Then
            aChar = Convert.ToInt32("A"c)
        ElseIf aChar = Convert.ToInt32("Z"c) Then
            aChar = Convert.ToInt32("0"c)
            lNewLetter = True
        Else
            aChar += 1
        End If

        Return lNewLetter
    End Function
End Module
