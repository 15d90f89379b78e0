''' <summary>
''' Implementations hold their own criteria; only the per-item yes/no test is fixed here.
''' </summary>
Public Interface IItemFilter(Of T)
    ''' <summary>
    ''' Includes a Keykey in a collection/defines criteria
    ''' </summary>
    ''' <param name="aItem">the Keykey that should be testet</param>
    ''' <returns>true: Keykey is included, false: not included</returns>
    Function Include(ByVal aItem As T) As Boolean
End Interface
