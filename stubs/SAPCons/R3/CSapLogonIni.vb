' Stands in for the saplogon list reader of the maker's SAPConsR3 library: the list is the stand-in's systems.
Imports System.Xml.Linq
Imports SAPConsBase
Imports SAPConsBase.Configuration

Namespace SAPConsR3
    Public Class CSapLogonIni
        Friend Shared Function FindSystem(aPredicate As Func(Of XElement, Boolean)) As XElement
            Return CSapSystem.SystemList().FirstOrDefault(aPredicate)
        End Function

        ''' <summary>Adds an R/3 logon entry per system of the list.</summary>
        Public Shared Sub ReadOldLogonData(aSection As CLogonConfigSection)
            For Each mSystem As XElement In CSapSystem.SystemList()
                aSection.LogonSettings.Add(New CLogonConfigElement With {.Title = CStr(mSystem.Attribute("title")), .LogonType = LogonType.R3,
                    .LogonSubtype = If(String.IsNullOrEmpty(CStr(mSystem.Attribute("group"))), LogonSubtype.R3, LogonSubtype.R3Logon),
                    .Id = CStr(mSystem.Attribute("id")), .Client = CStr(mSystem.Attribute("client")), .Server = CStr(mSystem.Attribute("server")),
                    .Number = CStr(mSystem.Attribute("number")), .Group = CStr(mSystem.Attribute("group")), .Language = "EN"})
            Next
        End Sub

        Public Shared Function GetSAPLogonConnections() As List(Of String)
            Return CSapSystem.SystemList().Select(Function(s) CStr(s.Attribute("title"))).ToList()
        End Function

        Public Shared Function GetR3SystemServers() As Dictionary(Of String, String)
            Return CSapSystem.SystemList().ToDictionary(Function(s) CStr(s.Attribute("id")), Function(s) CStr(s.Attribute("server")))
        End Function

        ''' <summary>Fills the connection fields of the list entry named aName; leaves them when there is none.</summary>
        Public Shared Sub FillR3Parameters(aName As String, ByRef aSystemId As String, ByRef aSapRouter As String, ByRef aInstanceNumber As String, ByRef aServer As String,
                                           ByRef aSubtype As LogonSubtype, ByRef aGroup As String, ByRef aSncName As String, ByRef aIsSnc As Boolean, ByRef aCodePage As String)
            Dim mSystem As XElement = FindSystem(Function(s) CStr(s.Attribute("title")) = aName)
            If mSystem Is Nothing Then Return
            aSystemId = CStr(mSystem.Attribute("id"))
            aSapRouter = ""
            aInstanceNumber = CStr(mSystem.Attribute("number"))
            aServer = CStr(mSystem.Attribute("server"))
            aGroup = If(CStr(mSystem.Attribute("group")), "")
            aSubtype = If(aGroup = "", LogonSubtype.R3, LogonSubtype.R3Logon)
            aSncName = ""
            aIsSnc = False
            aCodePage = ""
        End Sub
    End Class
End Namespace
