' Exception that carries the MessageBoxIcon to show with its message; both message constructors
' default the icon to Hand.
Imports System.Runtime.Serialization
Imports System.Windows.Forms

<Serializable()> _
Friend Class CSapWorkbookException
    Inherits System.Exception

#Region "Construction"
    Public Sub New(aMessage As String, Optional aMessageType As MessageBoxIcon = MessageBoxIcon.Hand)
        MyBase.New(aMessage)
        MessageIcon = aMessageType
    End Sub

    Public Sub New(aMessage As String, aInnerException As Exception, Optional aMessageType As MessageBoxIcon = MessageBoxIcon.Hand)
        MyBase.New(aMessage, aInnerException)
        MessageIcon = aMessageType
    End Sub

    Public Sub New(info As SerializationInfo, context As StreamingContext)
        MyBase.New(info, context)
    End Sub
#End Region

#Region "Properties - Message Icon ..."
    ''' <summary>
    ''' Icon that callers can use when showing this error in a message box.
    ''' </summary>
    Public Property MessageIcon() As MessageBoxIcon

#End Region

End Class
