' Stands in for the connector logic of the maker's SAPConsR3/SAPConsAccess libraries: both answer from a CSapSystem.
Imports SAPConsBase.Logging

Namespace SAPConsBase
    ''' <summary>Session on the SAP system stand-in; the subclasses pick the data set from the logon data.</summary>
    Public MustInherit Class CConnector
        Implements ISAPConsConnector

        Private m_System As CSapSystem
        Private m_User As String
        Private m_Database As String
        Private ReadOnly m_Log As ILog

        Protected Sub New(aLoggerName As String)
            m_Log = CLogManager.GetLogger(aLoggerName)
        End Sub

        ''' <summary>Opens the system named by the logon data; throws when it cannot be reached.</summary>
        Protected MustOverride Function OpenSystem(aLogonData As CLogonData) As CSapSystem

        Private ReadOnly Property System As CSapSystem
            Get
                If m_System Is Nothing Then Throw New InvalidOperationException("Not logged on")
                Return m_System
            End Get
        End Property

        Public Function Logon(ByRef aLogonData As CLogonData) As Boolean Implements ISAPConsConnector.Logon
            Dim mSystem As CSapSystem = OpenSystem(aLogonData)
            ' A replayed trace holds no password: its user must only be known to the system.
            If Not mSystem.CheckUser(aLogonData.User, aLogonData.Password, aLogonData.Type = LogonType.File) Then
                m_Log.Warn("Logon rejected: " & aLogonData.User)
                Return False
            End If
            ' The trace keeps what a replay logs on with (SAPConsR3.GAXL.ReadTrace), never the password.
            m_Log.Info(String.Format("Logon {0} @ {1}", aLogonData.User, aLogonData.SystemId) & If(String.IsNullOrEmpty(aLogonData.Client), "", " client " & aLogonData.Client))
            m_System = mSystem
            m_User = aLogonData.User
            m_Database = aLogonData.SystemId
            CSapSystem.Current = mSystem
            Return True
        End Function

        Public Sub Quit() Implements ISAPConsConnector.Quit
            m_Log.Info("Logoff " & m_User)
            m_System = Nothing
        End Sub

        Public Function GetProgramText(aTextId As String) As String Implements ISAPConsConnector.GetProgramText
            Return System.ProgramText(aTextId)
        End Function

        Public Function Aspect(aAspectId As String) As CAspectInstance Implements ISAPConsConnector.Aspect
            Return System.Aspect(aAspectId)
        End Function

        Public Function AspectList() As IEnumerable(Of CAspectInstance) Implements ISAPConsConnector.AspectList
            Return System.Aspects()
        End Function

        Public Function AspectDefinitionList(aAspectId As String) As IEnumerable(Of CCharDefinition) Implements ISAPConsConnector.AspectDefinitionList
            Return New CCharDefinitionList(System.Chars(aAspectId))
        End Function

        Public Function DependantChar(aAspectId As String, aCharId As String, aUsage As UsageType) As IEnumerable(Of String) Implements ISAPConsConnector.DependantChar
            Return System.Deps(aCharId)
        End Function

        Public Function CharValueList(aAspectId As String, aCharId As String, aDeps As IEnumerable(Of CCharIdValueId), aTextType As TextType) As IEnumerable(Of CValue) Implements ISAPConsConnector.CharValueList
            Return System.Values(aCharId, aDeps, aTextType)
        End Function

        Public Function CharSetList(aAspectId As String, aCharId As String, aDeps As IEnumerable(Of CCharIdValueId)) As IEnumerable(Of CValue) Implements ISAPConsConnector.CharSetList
            Return System.Objects(aCharId, "Set")
        End Function

        Public Function CharHierarchyList(aAspectId As String, aCharId As String, aDeps As IEnumerable(Of CCharIdValueId)) As IEnumerable(Of CValue) Implements ISAPConsConnector.CharHierarchyList
            Return System.Objects(aCharId, "Hierarchy")
        End Function

        Public Function CharAttributeList(aAspectId As String, aCharId As String, aDeps As IEnumerable(Of CCharIdValueId)) As IEnumerable(Of CValue) Implements ISAPConsConnector.CharAttributeList
            Return System.Objects(aCharId, "Attribute")
        End Function

        Public Function SetValues(aAspectId As String, aCharId As String, aSetId As String, aDeps As IEnumerable(Of CCharIdValueId), aTextType As TextType) As IEnumerable(Of CValue) Implements ISAPConsConnector.SetValues
            Return System.SetValues(aCharId, aSetId, aDeps, aTextType)
        End Function

        Public Function HierarchyValues(aAspectId As String, aCharId As String, aHierId As String, aDeps As IEnumerable(Of CCharIdValueId), aTextType As TextType, aLeavesOnly As Boolean) As IEnumerable(Of CHryValue) Implements ISAPConsConnector.HierarchyValues
            Return System.HierarchyValues(aCharId, aHierId, aTextType, aLeavesOnly)
        End Function

        Public Function AttributeValue(aAspectId As String, aCharId As String, aAttrId As String, aValueId As String, aDeps As IEnumerable(Of CCharIdValueId)) As String Implements ISAPConsConnector.AttributeValue
            Return System.AttributeValue(aCharId, aAttrId, aValueId)
        End Function

        Public Function Documentation() As CDocuInstance Implements ISAPConsConnector.Documentation
            Return New CDocuInstance With {.User = m_User, .Database = m_Database, .Version = System.Version, .DbVersion = System.Description, .QueryDate = Date.Now.ToString("yyyy-MM-dd HH:mm:ss")}
        End Function

        Public Function GetData(aAspectId As String, aSign As SignHandlingType, aSkipEmpty As Boolean, aVectors As IEnumerable(Of CVector)) As CGetDataResult Implements ISAPConsConnector.GetData
            m_Log.Debug("GetData " & aAspectId)
            Return System.GetData(aAspectId, aSign, aSkipEmpty, aVectors)
        End Function

        Public Function SetData(aAspectId As String, aSign As SignHandlingType, aTestRun As Boolean, aVectors As IEnumerable(Of CVector), aData As IEnumerable(Of CDataInstance), ByRef aMessage As String) As SetDataResultType Implements ISAPConsConnector.SetData
            Dim mResult As SetDataResultType = System.SetData(aAspectId, aSign, aTestRun, aVectors, aData, aMessage)
            m_Log.Info(String.Format("SetData {0}: {1} {2}", aAspectId, mResult, aMessage))
            Return mResult
        End Function

        Public Function GetNonUpdateable(aAspectId As String, aVectors As IEnumerable(Of CVector)) As IEnumerable(Of Integer) Implements ISAPConsConnector.GetNonUpdateable
            Return System.GetNonUpdateable(aAspectId, aVectors)
        End Function
    End Class
End Namespace
