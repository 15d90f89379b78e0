' Adds an undo action and a timestamp to a matrix header for backup records.
Imports System.ComponentModel

<Serializable()> _
Public Class CMatrixBackupHeaderXml
    Inherits CMatrixHeaderXml

    <DefaultValue(MatrixHeaderUndoType.None)> _
    Public Action As MatrixHeaderUndoType
    Public Timestamp As DateTime

End Class
