' Stands in for the maker's SAPConsR3 connector: the systems are those of the stand-in's data set (System elements).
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
            Dim mSystem As XElement = CSapLogonIni.FindSystem(Function(s) String.Equals(CStr(s.Attribute("id")), aLogonData.SystemId, StringComparison.OrdinalIgnoreCase))
            If mSystem Is Nothing Then Throw New ApplicationException(String.Format("System {0} is not reachable", aLogonData.SystemId))
            If Not String.IsNullOrEmpty(aLogonData.Client) AndAlso aLogonData.Client <> CStr(mSystem.Attribute("client")) Then
                Throw New ApplicationException(String.Format("Client {0} does not exist in system {1}", aLogonData.Client, aLogonData.SystemId))
            End If
            Return New CSapSystem(CSapSystem.DefaultDataSetFile, "R3." & CStr(mSystem.Attribute("id")) & "." & CStr(mSystem.Attribute("client")))
        End Function
    End Class
End Namespace
