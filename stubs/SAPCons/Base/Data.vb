' Stands in for the data classes of the maker's SAPConsBase library.
Namespace SAPConsBase
    Public Class CLogonData
        Public Sub New(aType As LogonType)
            Type = aType
        End Sub
        Public ReadOnly Property Type As LogonType
        Public Property Name As String
        Public Property User As String
        Public Property Password As String
        Public Property SystemId As String
        Public Property Langu As String
        Public Property Client As String
        Public Property Group As String
        Public Property Server As String
        Public Property Number As String
        Public Property CodePage As String
        Public Property GwHost As String
        Public Property GwService As String
        Public Property SNCName As String
        Public Property SAProuter As String
        Public Property AccessUser As String
        Public Property AccessPassword As String
        Public Property Subtype As LogonSubtype
    End Class

    Public Class CCharIdValueId
        Public Property CharId As String
        Public Property ValueId As String
    End Class

    Public Class CValue
        Public Sub New()
        End Sub

        Public Sub New(aValueId As String, aDescription As String)
            ValueId = aValueId
            Value = aValueId
            Description = aDescription
            Text = aDescription
        End Sub
        Public Property ValueId As String
        Public Property Value As String
        Public Property Description As String
        Public Property Text As String
    End Class

    Public Class CHryValue
        Public Property Value As String
        Public Property ValueDesc As String
        Public Property HierLevel As Integer
        Public Property IsLeaf As Boolean
        Public Property ParentCharId As String
        Public Property NodeCharId As String
        Public Property CompoundChar As String
    End Class

    Public Class CVector
        Public Property CharId As String
        Public Property ValueId As String
        Public Property HierId As String
        Public Property ParentCharId As String
        Public Property NodeCharId As String
        Public Property CompoundChar As String
        Public Property HierLevel As Integer
        Public Property IsSet As Boolean
        Public Property IsNode As Boolean
        Public Property Direction As DirectionType
    End Class

    Public Class CCharDefinition
        Public Property CharId As String
        Public Property Description As String
        Public Property IsVisible As Boolean
        Public Property IsSummable As Boolean
        Public Property HasSingle As Boolean
        Public Property HasSet As Boolean
        Public Property HasHierarchy As Boolean
        Public Property HasAttribute As Boolean
        Public Property IsNewGroup As Boolean
        Public Property LazyCompound As LazyCompoundType
        Public Property TextTypes As TextTypes
    End Class

    Public Class CAspectInstance
        Public Property AspectID As String
        Public Property AspectDescription As String
        Public Property HasMassInterface As Boolean
        Public Property NoPost As Boolean
        Public Property NoPivot As Boolean
        Public Property NoSets As Boolean
        Public Property NoHierarchies As Boolean
        Public Property NoAttributes As Boolean
        Public Property NoValidate As Boolean
        Public Property UpdateModes As UpdateModeType
    End Class

    Public Class CDocuInstance
        Public Property User As String
        Public Property Database As String
        Public Property Version As String
        Public Property DbVersion As String
        Public Property QueryDate As String
    End Class

    ''' <summary>One key-figure value of a line: Value / 10 ^ DecimalPlaces is the figure.</summary>
    Public Class CDataInstance
        Public Property Column As Integer
        Public Property Value As Double
        Public Property DecimalPlaces As Integer
    End Class

    Public Class CGetDataResult
        Public Property Data As IEnumerable(Of CDataInstance)
    End Class
End Namespace

Namespace SAPConsBase
    ''' <summary>The characteristics of an aspect; enumerated as strings it gives their ids.</summary>
    Public Class CCharDefinitionList
        Inherits List(Of CCharDefinition)
        Implements IEnumerable(Of String)

        Public Sub New(aItems As IEnumerable(Of CCharDefinition))
            MyBase.New(aItems)
        End Sub

        Public Function GetCharIdEnumerator() As IEnumerator(Of String) Implements IEnumerable(Of String).GetEnumerator
            Return ConvertAll(Function(c) c.CharId).GetEnumerator()
        End Function
    End Class
End Namespace
