''' <summary>
''' Holds five values (Released, User, Database, Comment, Password) and copies them to and from the
''' workbook's LockInfoStorage object. Clear resets them to Date.MinValue and Nothing. Load copies
''' values only when storage exists, so with no storage the current values stay as they were rather
''' than being cleared. Save creates the storage object if it is missing, then overwrites all five
''' stored fields.
''' </summary>
Public Class CLockInfo

    Public Property Released As Date
    Public Property User As String
    Public Property Database As String
    Public Property Comment As String
    Public Property Password As String

    Public Sub Clear()
        Released = Date.MinValue
        User = Nothing
        Database = Nothing
        Comment = Nothing
        Password = Nothing
    End Sub

    Public Sub Load()

        If (Globals.ThisWorkbook.LockInfoStorage IsNot Nothing) Then
            Released = Globals.ThisWorkbook.LockInfoStorage.Released
            User = Globals.ThisWorkbook.LockInfoStorage.User
            Database = Globals.ThisWorkbook.LockInfoStorage.Database
            Comment = Globals.ThisWorkbook.LockInfoStorage.Comment
            Password = Globals.ThisWorkbook.LockInfoStorage.Password
        End If

    End Sub

    Public Sub Save()

        If (Globals.ThisWorkbook.LockInfoStorage Is Nothing) Then
            Globals.ThisWorkbook.LockInfoStorage = New CLockInfoXml()
        End If
        Globals.ThisWorkbook.LockInfoStorage.Released = Released
        Globals.ThisWorkbook.LockInfoStorage.User = User
        Globals.ThisWorkbook.LockInfoStorage.Database = Database
        Globals.ThisWorkbook.LockInfoStorage.Comment = Comment
        Globals.ThisWorkbook.LockInfoStorage.Password = Password

    End Sub

End Class
