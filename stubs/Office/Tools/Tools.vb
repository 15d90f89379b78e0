' Stand-in for the VSTO tools types (Microsoft.Office.Tools: ActionsPane, ICachedDataProvider) and the data cache that
' keeps the <Cached> members of a host item in its document.
Imports System.IO
Imports System.Reflection
Imports System.Xml.Serialization
Imports Microsoft.VisualStudio.Tools.Applications.Runtime

Namespace Microsoft.Office.Tools

    ''' <summary>The document's task pane; the host may show it next to the sheet.</summary>
    Public Class ActionsPane
        Inherits System.Windows.Forms.UserControl
        Implements System.ComponentModel.ISupportInitialize

        Private m_InitCount As Integer

        Public Sub BeginInit() Implements System.ComponentModel.ISupportInitialize.BeginInit
            m_InitCount += 1
            SuspendLayout()
        End Sub

        Public Sub EndInit() Implements System.ComponentModel.ISupportInitialize.EndInit
            If m_InitCount = 0 Then Throw New InvalidOperationException("EndInit without BeginInit.")
            m_InitCount -= 1
            ResumeLayout()
        End Sub
    End Class

    Public Interface ICachedDataProvider
        ReadOnly Property IsCacheInitialized As Boolean
        Sub FillCachedData(hostItem As Object)
        Sub StartCaching(hostItem As Object, memberName As String)
        Sub StopCaching(hostItem As Object, memberName As String)
        Function IsCached(hostItem As Object, memberName As String) As Boolean
        Function NeedsFill(hostItem As Object, memberName As String) As Boolean
    End Interface

    ''' <summary>
    ''' Keeps the public members marked Cached of a host item as XML strings in the document's cached data
    ''' (the dictionary that the workbook file save and open keep).
    ''' </summary>
    Friend NotInheritable Class CachedDataHost
        Implements ICachedDataProvider

        Private ReadOnly m_Store As IDictionary(Of String, String)
        Private ReadOnly m_Cached As New HashSet(Of String)(StringComparer.Ordinal)

        Friend Sub New(aStore As IDictionary(Of String, String), aHostType As Type)
            m_Store = aStore
            ' Only public instance properties are scanned, so a public field marked Cached is
            ' never kept by this stub, whereas VSTO also caches public fields that carry the
            ' attribute.
            For Each lProperty As PropertyInfo In aHostType.GetProperties(BindingFlags.Public Or BindingFlags.Instance)
                If lProperty.IsDefined(GetType(CachedAttribute), True) Then m_Cached.Add(lProperty.Name)
            Next
        End Sub

        Public ReadOnly Property IsCacheInitialized As Boolean Implements ICachedDataProvider.IsCacheInitialized
            Get
                Return m_Store.Count > 0
            End Get
        End Property

        Public Sub FillCachedData(hostItem As Object) Implements ICachedDataProvider.FillCachedData
            For Each lName As String In m_Cached
                If m_Store.ContainsKey(lName) Then
                    Dim lProperty As PropertyInfo = GetMember(hostItem, lName)
                    Using lReader As New StringReader(m_Store(lName))
                        lProperty.SetValue(hostItem, New XmlSerializer(lProperty.PropertyType).Deserialize(lReader))
                    End Using
                End If
            Next
        End Sub

        ''' <summary>Writes the current values of the cached members into the store (Nothing removes the entry).</summary>
        Friend Sub SaveCachedData(aHostItem As Object)
            For Each lName As String In m_Cached
                Dim lProperty As PropertyInfo = GetMember(aHostItem, lName)
                Dim lValue As Object = lProperty.GetValue(aHostItem)
                If lValue Is Nothing Then
                    m_Store.Remove(lName)
                Else
                    Using lWriter As New StringWriter()
                        Dim lSerializer As New XmlSerializer(lProperty.PropertyType)
                        lSerializer.Serialize(lWriter, lValue)
                        m_Store(lName) = lWriter.ToString()
                    End Using
                End If
            Next
        End Sub

        Public Sub StartCaching(hostItem As Object, memberName As String) Implements ICachedDataProvider.StartCaching
            GetMember(hostItem, memberName)
            m_Cached.Add(memberName)
        End Sub

        Public Sub StopCaching(hostItem As Object, memberName As String) Implements ICachedDataProvider.StopCaching
            m_Cached.Remove(memberName)
            m_Store.Remove(memberName)
        End Sub

        Public Function IsCached(hostItem As Object, memberName As String) As Boolean Implements ICachedDataProvider.IsCached
            Return m_Cached.Contains(memberName)
        End Function

        Public Function NeedsFill(hostItem As Object, memberName As String) As Boolean Implements ICachedDataProvider.NeedsFill
            Return m_Cached.Contains(memberName) AndAlso m_Store.ContainsKey(memberName)
        End Function

        Private Shared Function GetMember(aHostItem As Object, aName As String) As PropertyInfo
            Dim lProperty As PropertyInfo = aHostItem.GetType().GetProperty(aName, BindingFlags.Public Or BindingFlags.Instance)
            If lProperty Is Nothing Then Throw New ArgumentException("The host item has no public property '" & aName & "'.")
            Return lProperty
        End Function
    End Class

End Namespace
