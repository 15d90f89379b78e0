' Stands in for the connector interface of the maker's SAPConsBase library.
Namespace SAPConsBase
    Public Interface ISAPConsConnector
        Function Logon(ByRef aLogonData As CLogonData) As Boolean
        Sub Quit()
        Function GetProgramText(aTextId As String) As String
        Function Aspect(aAspectId As String) As CAspectInstance
        Function AspectList() As IEnumerable(Of CAspectInstance)
        Function AspectDefinitionList(aAspectId As String) As IEnumerable(Of CCharDefinition)
        Function DependantChar(aAspectId As String, aCharId As String, aUsage As UsageType) As IEnumerable(Of String)
        Function CharValueList(aAspectId As String, aCharId As String, aDeps As IEnumerable(Of CCharIdValueId), aTextType As TextType) As IEnumerable(Of CValue)
        Function CharSetList(aAspectId As String, aCharId As String, aDeps As IEnumerable(Of CCharIdValueId)) As IEnumerable(Of CValue)
        Function CharHierarchyList(aAspectId As String, aCharId As String, aDeps As IEnumerable(Of CCharIdValueId)) As IEnumerable(Of CValue)
        Function CharAttributeList(aAspectId As String, aCharId As String, aDeps As IEnumerable(Of CCharIdValueId)) As IEnumerable(Of CValue)
        Function SetValues(aAspectId As String, aCharId As String, aSetId As String, aDeps As IEnumerable(Of CCharIdValueId), aTextType As TextType) As IEnumerable(Of CValue)
        Function HierarchyValues(aAspectId As String, aCharId As String, aHierId As String, aDeps As IEnumerable(Of CCharIdValueId), aTextType As TextType, aLeavesOnly As Boolean) As IEnumerable(Of CHryValue)
        Function AttributeValue(aAspectId As String, aCharId As String, aAttrId As String, aValueId As String, aDeps As IEnumerable(Of CCharIdValueId)) As String
        Function Documentation() As CDocuInstance
        Function GetData(aAspectId As String, aSign As SignHandlingType, aSkipEmpty As Boolean, aVectors As IEnumerable(Of CVector)) As CGetDataResult
        Function SetData(aAspectId As String, aSign As SignHandlingType, aTestRun As Boolean, aVectors As IEnumerable(Of CVector), aData As IEnumerable(Of CDataInstance), ByRef aMessage As String) As SetDataResultType
        Function GetNonUpdateable(aAspectId As String, aVectors As IEnumerable(Of CVector)) As IEnumerable(Of Integer)
    End Interface
End Namespace
