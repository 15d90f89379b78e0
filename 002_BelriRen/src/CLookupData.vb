''' <summary>
''' Holds one key and one value in private fields behind read-write properties, and overrides
''' GetHashCode so that pairs with equal keys hash alike whatever their values.
''' </summary>
Class CLookupData(Of TKey, TValue)


    Private m_Key As TKey
    Public Property Key() As TKey
        Get
            Return m_Key
        End Get

        Set(ByVal value As TKey)
            ' Setting the key changes what GetHashCode returns, so a pair already stored in a
            ' hashed collection would afterwards hash differently.
            m_Key = value
        End Set
    End Property


    Private m_Value As TValue
    Public Property Value() As TValue
        Get
            Return m_Value
        End Get

        Set(ByVal value As TValue)
            m_Value = value
        End Set
    End Property

    ''' <summary>
    ''' The hash depends on Key alone. A Nothing key hashes to -1.
    ''' </summary>
    Public Overrides Function GetHashCode() As Integer
        If m_Key Is Nothing Then
            Return -1
        Else
            Return m_Key.GetHashCode
        End If

    End Function

End Class
