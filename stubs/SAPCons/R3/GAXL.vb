' Stands in for the maker's SAPConsR3 connector: the systems are those of the stand-in's data set (System elements);
' a File logon replays a trace that the connector wrote (SAPR3_LOGGER) and logs on to the system it records.
Imports System.Text.RegularExpressions
Imports System.Xml.Linq
Imports SAPConsBase

Namespace SAPConsR3
    ''' <summary>R/3 connector: SystemId and Client pick a system of the stand-in's data set.</summary>
    Public Class GAXL
        Inherits CConnector

        Public Sub New()
            MyBase.New("SAPR3_LOGGER")
        End Sub

        Protected Overrides Function OpenSystem(aLogonData As CLogonData) As CSapSystem
            If aLogonData.Type = LogonType.File Then ReadTrace(aLogonData)
            Dim mSystem As XElement = CSapLogonIni.FindSystem(Function(s) String.Equals(CStr(s.Attribute("id")), aLogonData.SystemId, StringComparison.OrdinalIgnoreCase))
            If mSystem Is Nothing Then Throw New ApplicationException(String.Format("System {0} is not reachable", aLogonData.SystemId))
            If Not String.IsNullOrEmpty(aLogonData.Client) AndAlso aLogonData.Client <> CStr(mSystem.Attribute("client")) Then
                Throw New ApplicationException(String.Format("Client {0} does not exist in system {1}", aLogonData.Client, aLogonData.SystemId))
            End If
            Return New CSapSystem(CSapSystem.DefaultDataSetFile, "R3." & CStr(mSystem.Attribute("id")) & "." & CStr(mSystem.Attribute("client")))
        End Function

        ''' <summary>Takes user, system and client of the last logon the trace file (SystemId) records.</summary>
        Private Shared Sub ReadTrace(aLogonData As CLogonData)
            Dim mLogon As Match = IO.File.ReadLines(aLogonData.SystemId).Select(Function(l) Regex.Match(l, "^[^;]*;[^;]*;SAPR3_LOGGER;Logon (\S+) @ (\S+)(?: client (\S+))?$")).LastOrDefault(Function(m) m.Success)
            If mLogon Is Nothing Then Throw New ApplicationException(String.Format("{0} is not a trace of SAPConsR3", aLogonData.SystemId))
            aLogonData.User = mLogon.Groups(1).Value
            aLogonData.SystemId = mLogon.Groups(2).Value
            aLogonData.Client = mLogon.Groups(3).Value
        End Sub
    End Class
End Namespace
