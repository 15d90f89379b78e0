' Holds a matrix's options (name, sign handling, scaling factor, update mode) for data binding.
' Each setter raises PropertyChanged with the property's name, even when the value is unchanged.
' Validation messages are reported through IDataErrorInfo, and only MatrixName is checked.
Imports System.ComponentModel
Imports SAPConsBase

Friend Class CMatrixOptions
    Implements INotifyPropertyChanged
    Implements IDataErrorInfo

    Private m_matrixName As String
    Public Property MatrixName() As String
        Get
            Return m_matrixName
        End Get
        Set(ByVal value As String)
            m_matrixName = value
            NotifyPropertyChanged("MatrixName")
        End Set
    End Property

    Private m_signLogic As SignHandlingType
    Public Property SignLogic() As SignHandlingType
        Get
            Return m_signLogic
        End Get
        Set(ByVal value As SignHandlingType)
            m_signLogic = value
            NotifyPropertyChanged("SignLogic")
        End Set
    End Property

    Private m_scalingFactor As Integer
    Public Property ScalingFactor() As Integer
        Get
            Return m_scalingFactor
        End Get
        Set(ByVal value As Integer)
            m_scalingFactor = value
            NotifyPropertyChanged("ScalingFactor")
        End Set
    End Property

    Private m_updateMode As UpdateModeType
    Public Property UpdateMode() As UpdateModeType
        Get
            Return m_updateMode
        End Get
        Set(ByVal value As UpdateModeType)
            m_updateMode = value
            NotifyPropertyChanged("UpdateMode")
        End Set
    End Property

    Protected Sub NotifyPropertyChanged(ByVal info As String)
        RaiseEvent PropertyChanged(Me, New PropertyChangedEventArgs(info))
    End Sub

    Public Event PropertyChanged(ByVal sender As Object, ByVal e As System.ComponentModel.PropertyChangedEventArgs) Implements System.ComponentModel.INotifyPropertyChanged.PropertyChanged

    ''' <summary>
    ''' No object-level error is reported; validation happens per property through Item.
    ''' </summary>
    Public ReadOnly Property [Error]() As String Implements System.ComponentModel.IDataErrorInfo.Error
        Get
            Return Nothing
        End Get
    End Property

    ''' <summary>
    ''' Returns the R3Text("MNP") message when the name is empty or contains a space. Any other
    ''' property, or a valid name, yields Nothing, which means no error.
    ''' </summary>
    Public ReadOnly Property Item(ByVal columnName As String) As String Implements System.ComponentModel.IDataErrorInfo.Item
        Get
            Select Case columnName
                Case "MatrixName"
                    If String.IsNullOrEmpty(MatrixName) Then
                        Return Declaration.R3Text("MNP")
                    ElseIf MatrixName.Contains(" ") Then
                        Return Declaration.R3Text("MNP")
                    End If
            End Select
            Return Nothing
        End Get
    End Property
End Class
