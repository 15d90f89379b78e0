' Stand-in for the workbook's macro module (the functions that cell formulas and Application.Run call): each macro
' hands on to the automation object that the customization's GetAutomationObject returned. A workbook with macros of
' its own (sap_customer_auto_open ...) has a module that inherits this one (HostLoader.Start's aMacros).

''' <summary>The workbook's macros; Excel.Application.Run and the formulas call its public methods by name.</summary>
Public Class CMacroModule

    ''' <summary>The automation object of the started customization (set by HostLoader).</summary>
    Friend Property AutomationObject As Object

    Private ReadOnly Property Automation As Object
        Get
            If AutomationObject Is Nothing Then Throw New InvalidOperationException("The workbook customization has not started.")
            Return AutomationObject
        End Get
    End Property

    ''' <summary>=SAPCell: the second argument is a value (text) or a cell reference (Range).</summary>
    Public Function SAPCell(aCharId As Object, aValueOrReference As Object, aHierLevel As Object, aHierId As Object,
                            aParentCharId As Object, aNodeCharId As Object, aCompoundChar As Object, aObjectId As Object,
                            aLazyCompound As Object, aCompCharId As Object, aIndent As Object, aIsSet As Object,
                            aIsNode As Object, aTextType As Object) As Object
        If TypeOf aValueOrReference Is Excel.Range Then
            Return Automation.FormulaSapCellReference(aCharId, aValueOrReference, aHierLevel, aHierId, aParentCharId, aNodeCharId,
                                                      aCompoundChar, aObjectId, aLazyCompound, aCompCharId, aIndent, aIsSet, aIsNode, aTextType)
        End If
        Return Automation.FormulaSapCellValue(aCharId, aValueOrReference, aHierLevel, aHierId, aParentCharId, aNodeCharId,
                                              aCompoundChar, aObjectId, aLazyCompound, aCompCharId, aIndent, aIsSet, aIsNode, aTextType)
    End Function

    ''' <summary>=SAPCellAttribute(aspect, char, attribute, cell, count, char1, value1, char2, value2 ...)</summary>
    Public Function SAPCellAttribute(aAspectId As Object, aCharId As Object, aAttrId As Object, aAddress As Object,
                                     aCount As Object, ParamArray aDependencies() As Object) As Object
        Dim lCount As Integer = CInt(aCount)
        Dim lPairs(lCount - 1, 1) As String
        For i As Integer = 0 To lCount - 1
            lPairs(i, 0) = CStr(aDependencies(2 * i))
            lPairs(i, 1) = CStr(aDependencies(2 * i + 1))
        Next
        Return Automation.FormulaSapCellAttribute(aAspectId, aCharId, aAttrId, aAddress, lPairs)
    End Function

    Public Function SAPUser(aSheetCodeName As Object, aMatrixName As Object) As Object
        Return Automation.FormulaSapUser(aSheetCodeName, aMatrixName)
    End Function

    Public Function SAPDate(aSheetCodeName As Object, aMatrixName As Object) As Object
        Return Automation.FormulaSapDate(aSheetCodeName, aMatrixName)
    End Function

    Public Function SAPScale(aSheetCodeName As Object, aMatrixName As Object) As Object
        Return Automation.FormulaSapScale(aSheetCodeName, aMatrixName)
    End Function

    ''' <summary>=SAPF4Help(): the list of the F4 validation (name SAPFuncF4Help).</summary>
    Public Function SAPF4Help(Optional aIsHier As Object = False) As Object
        Return Automation.FormulaSapF4Help(CBool(aIsHier))
    End Function

    ''' <summary>The macro that the workbook binds to the F4 hot key with OnKey.</summary>
    Public Sub SAPF4HelpHotKey()
        Automation.FormulaSapF4Help()
    End Sub
End Class
