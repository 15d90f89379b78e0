' Stands in for the maker's SAPConsAccess library: the Access connector; its database is a data set file.
Imports SAPConsBase

Namespace SAPConsAccess
    ''' <summary>Connector whose SystemId is the path of a data set file.</summary>
    Public Class GAXL
        Inherits CConnector

        Public Sub New()
            MyBase.New("ACCESS_LOGGER")
        End Sub

        Protected Overrides Function OpenSystem(aLogonData As CLogonData) As CSapSystem
            Return New CSapSystem(aLogonData.SystemId, "Access." & IO.Path.GetFileNameWithoutExtension(aLogonData.SystemId))
        End Function
    End Class
End Namespace
