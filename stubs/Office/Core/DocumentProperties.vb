' Stand-in for the Office document properties (Microsoft.Office.Core.DocumentProperties, DocumentProperty).
Namespace Microsoft.Office.Core

    ''' <summary>
    ''' Only three property types exist in this stub, while Office's enumeration also has a date
    ''' type and a float type; a property of any other type is stored as text by
    ''' DocumentProperty.Value.
    ''' </summary>
    Public Enum MsoDocProperties
        msoPropertyTypeNumber = 1
        msoPropertyTypeBoolean = 2
        msoPropertyTypeString = 4
    End Enum

    ''' <summary>One custom document property; its value is kept in the form of its type.</summary>
    Public Class DocumentProperty
        Private m_Parent As DocumentProperties
        Private m_Value As Object

        Friend Sub New(aParent As DocumentProperties, aName As String, aLinkToContent As Boolean, aType As MsoDocProperties, aValue As Object, aLinkSource As Object)
            m_Parent = aParent
            Name = aName
            LinkToContent = aLinkToContent
            Type = aType
            LinkSource = aLinkSource
            Value = aValue
        End Sub

        Public ReadOnly Property Name As String
        Public ReadOnly Property Type As MsoDocProperties
        Public ReadOnly Property LinkToContent As Boolean
        Public ReadOnly Property LinkSource As Object

        Public Property Value As Object
            Get
                Return m_Value
            End Get
            Set(aValue As Object)
                Select Case Type
                    Case MsoDocProperties.msoPropertyTypeNumber
                        m_Value = CInt(aValue)
                    Case MsoDocProperties.msoPropertyTypeBoolean
                        m_Value = CBool(aValue)
                    Case Else
                        m_Value = CStr(aValue)
                End Select
            End Set
        End Property

        Public Sub Delete()
            m_Parent.Remove(Me)
        End Sub
    End Class

    ''' <summary>The custom document properties of one workbook.</summary>
    Public Class DocumentProperties
        Implements IEnumerable

        Private ReadOnly m_Items As New List(Of DocumentProperty)

        Public ReadOnly Property Count As Integer
            Get
                Return m_Items.Count
            End Get
        End Property

        ''' <summary>By name (not case-sensitive) or by 1-based position; throws when there is none.</summary>
        Default Public ReadOnly Property Item(aIndex As Object) As DocumentProperty
            Get
                ' An unknown name or an out-of-range position throws an ordinary .NET
                ' ArgumentException here, where Office raises a COM error through interop.
                If TypeOf aIndex Is String Then
                    Dim lName As String = CStr(aIndex)
                    Dim lProperty As DocumentProperty = m_Items.Find(Function(p) String.Equals(p.Name, lName, StringComparison.OrdinalIgnoreCase))
                    If lProperty Is Nothing Then Throw New ArgumentException("No document property named '" & lName & "'.")
                    Return lProperty
                End If
                Dim lPos As Integer = CInt(aIndex)
                If lPos < 1 OrElse lPos > m_Items.Count Then Throw New ArgumentOutOfRangeException(NameOf(aIndex))
                Return m_Items(lPos - 1)
            End Get
        End Property

        Public Function Add(Name As String, LinkToContent As Boolean, Optional Type As Object = Nothing, Optional Value As Object = Nothing, Optional LinkSource As Object = Nothing) As DocumentProperty
            If String.IsNullOrEmpty(Name) Then Throw New ArgumentException("A document property needs a name.")
            If m_Items.Exists(Function(p) String.Equals(p.Name, Name, StringComparison.OrdinalIgnoreCase)) Then
                Throw New ArgumentException("A document property named '" & Name & "' exists already.")
            End If
            Dim lType As MsoDocProperties = If(Type Is Nothing, MsoDocProperties.msoPropertyTypeString, CType(Type, MsoDocProperties))
            Dim lProperty As New DocumentProperty(Me, Name, LinkToContent, lType, Value, LinkSource)
            m_Items.Add(lProperty)
            Return lProperty
        End Function

        Friend Sub Remove(aProperty As DocumentProperty)
            m_Items.Remove(aProperty)
        End Sub

        Public Function GetEnumerator() As IEnumerator Implements IEnumerable.GetEnumerator
            Return m_Items.ToList().GetEnumerator()
        End Function
    End Class

End Namespace
