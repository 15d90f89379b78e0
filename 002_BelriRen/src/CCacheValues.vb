' Keeps an in-memory cache of description texts and attribute values, both keyed by characteristic
' identifiers, and copies it to and from an XML storage object. Texts are grouped into named
' collections whose name is the characteristic id plus a suffix for the text type. Each entry key
' joins the compared characteristic and the node characteristic with "@". GetText tries exact keys
' first and then wildcard patterns built for the VB Like operator. Load clears both stores before
' refilling them, so it replaces anything added earlier, and Save rewrites the target storage
' completely.
Imports System.Collections.Generic
Imports SAPConsBase
Imports SAPConsBase.Configuration
Imports SAPConsBase.Logging


Friend Class CCacheValues

#Region " member variables "
    ''' <summary>
    ''' Returned by the lookups when nothing matches or an argument is Nothing; GetText with
    ''' TextType.Any treats a result equal to this marker as a miss and moves on to the next text
    ''' type.
    ''' </summary>
    Public Const UNKNOWN_VALUE As String = "# ??? #"

    ''' <summary>
    ''' Initial capacity of each named text collection; it only presizes the dictionary and sets no
    ''' limit.
    ''' </summary>
    Private Const DEFAULT_COLLECTION_SIZE As Integer = 128

    Private Shared ReadOnly m_Log As ILog = CLogManager.GetLogger(GetType(CCacheValues))

    Private ReadOnly m_Texts As Dictionary(Of String, CNamedCollection)
    ''' <summary>
    ''' Unindexed list, so every add and get scans it in full; SingleOrDefault would throw if two
    ''' entries shared all four ids, which AddAttributeValue prevents by updating instead of
    ''' appending.
    ''' </summary>
    Private ReadOnly m_Attributes As List(Of CAttributeEntry)
#End Region

#Region " assistant classes "
    ''' <summary>
    ''' Name repeats the dictionary key in m_Texts so that Save can write it without the key.
    ''' </summary>
    Private Class CNamedCollection
        Public ReadOnly Name As String
        Public ReadOnly Collection As IDictionary(Of String, CCacheEntry)

        Public Sub New(aName As String, Optional aInitialCollectionSize As Integer = DEFAULT_COLLECTION_SIZE)

            Me.Name = aName
            Me.Collection = New Dictionary(Of String, CCacheEntry)(aInitialCollectionSize, StringComparer.InvariantCulture)

        End Sub

    End Class

    Private Class CCacheEntry
        Public Sub New()

        End Sub

        ''' <summary>
        ''' Id is always equal to the entry's key in its collection; Load relies on this by using Id
        ''' as the key again.
        ''' </summary>
        Public Property Id As String
        Public Property Desc As String
    End Class

    Private Class CAttributeEntry
        Public Sub New()

        End Sub

        Public Property AspectId As String
        Public Property CharId As String
        Public Property ValueId As String
        Public Property AttributeId As String
        Public Property AttributeValue As String
    End Class
#End Region

#Region " constructors "

    Public Sub New()
        m_Texts = New Dictionary(Of String, CNamedCollection)(StringComparer.InvariantCulture)
        m_Attributes = New List(Of CAttributeEntry)
    End Sub
#End Region

#Region " methods - public "

    Public Sub AddText(aCharId As String, aNodeCharId As String, aCompChar As String, aDesc As String, aTextType As TextType)

        If aCharId Is Nothing Then
            Throw New ArgumentNullException("aCharId", "Parameter aCharId is nothing")
        End If

        If aNodeCharId Is Nothing Then
            Throw New ArgumentNullException("aNodeCharId", "Parameter aNodeCharId is nothing")
        End If

        If aCompChar Is Nothing Then
            Throw New ArgumentNullException("aCompChar", "Parameter aCompChar is nothing")
        End If

        Dim lCollectionName As String
        Dim lCollection As CNamedCollection = Nothing
        Dim lCacheEntry As CCacheEntry = Nothing
        Dim lCacheId As String

        ' The suffixes keep the text types apart; Normal, Any and every other value share the
        ' plain characteristic id, so they overwrite one another.
        Select Case aTextType
            Case TextType.Comparison
                lCollectionName = aCharId & "@1"
            Case TextType.Selection
                lCollectionName = aCharId & "@2"
            Case Else
                lCollectionName = aCharId
        End Select

        lCacheId = aCompChar & "@" & aNodeCharId

        If m_Texts.TryGetValue(lCollectionName, lCollection) Then
            If lCollection.Collection.TryGetValue(lCacheId, lCacheEntry) Then
                ' Overwrites only a differing description; the end state is the same as assigning
                ' unconditionally.
                If String.Compare(lCacheEntry.Desc, aDesc, StringComparison.InvariantCulture) <> 0 Then
                    lCacheEntry.Desc = aDesc
                End If
            Else
                lCacheEntry = New CCacheEntry()
                lCacheEntry.Id = lCacheId
                lCacheEntry.Desc = aDesc

                lCollection.Collection.Add(lCacheId, lCacheEntry)
            End If
        Else
            lCollection = New CNamedCollection(lCollectionName, DEFAULT_COLLECTION_SIZE)
            lCacheEntry = New CCacheEntry()
            lCacheEntry.Id = lCacheId
            lCacheEntry.Desc = aDesc
            lCollection.Collection.Add(lCacheId, lCacheEntry)

            m_Texts(lCollectionName) = lCollection
        End If
    End Sub


    ''' <summary>
    ''' Unlike AddText, Nothing arguments give UNKNOWN_VALUE instead of an exception. The default
    ''' empty aCompChar looks up the key "@" plus the node id.
    ''' </summary>
    Public Function GetText(aCharId As String, aNodeCharId As String, aTextType As TextType, Optional aCompChar As String = "") As String

        If aCharId Is Nothing Then
            Return UNKNOWN_VALUE
        End If

        If aNodeCharId Is Nothing Then
            Return UNKNOWN_VALUE
        End If

        If aCompChar Is Nothing Then
            Return UNKNOWN_VALUE
        End If

        Dim lResult As String
        Dim lCollectionName As String
        Dim lCollection As CNamedCollection
        Dim lCacheEntry As CCacheEntry = Nothing

        lResult = UNKNOWN_VALUE

        ' Any tries Normal, then Selection, then Comparison, and keeps the first result that is
        ' neither empty nor UNKNOWN_VALUE; lCollectionName only holds the intermediate results
        ' here. If all three miss, the Normal result is returned, which may be an empty
        ' description.
        If aTextType = TextType.Any Then
            lResult = GetText(aCharId, aNodeCharId, TextType.Normal, aCompChar)

            If String.IsNullOrEmpty(lResult) OrElse String.Compare(lResult, UNKNOWN_VALUE, StringComparison.InvariantCulture) = 0 Then
                lCollectionName = GetText(aCharId, aNodeCharId, TextType.Selection, aCompChar)

                If Not String.IsNullOrEmpty(lCollectionName) AndAlso String.Compare(lCollectionName, UNKNOWN_VALUE, StringComparison.InvariantCulture) <> 0 Then
                    lResult = lCollectionName
                End If

                If String.IsNullOrEmpty(lCollectionName) OrElse String.Compare(lCollectionName, UNKNOWN_VALUE, StringComparison.InvariantCulture) = 0 Then
                    lCollectionName = GetText(aCharId, aNodeCharId, TextType.Comparison, aCompChar)

                    If Not String.IsNullOrEmpty(lCollectionName) AndAlso String.Compare(lCollectionName, UNKNOWN_VALUE, StringComparison.InvariantCulture) <> 0 Then
                        lResult = lCollectionName
                    End If
                End If
            End If

            GetText = lResult
            Exit Function
        End If

        Select Case aTextType
            Case TextType.Comparison
                lCollectionName = aCharId & "@1"
            Case TextType.Selection
                lCollectionName = aCharId & "@2"
            Case Else
                lCollectionName = aCharId
        End Select

        lCollection = Nothing

        If m_Texts.TryGetValue(lCollectionName, lCollection) Then
            ' A plain compared characteristic, with no leading "@" and no "@@", is tried in three
            ' steps: the exact key, then the generic "@node" entry, then wildcard matching.
            If Not aCompChar.StartsWith("@", StringComparison.InvariantCulture) AndAlso Not aCompChar.Contains("@@") Then
                lCacheEntry = Nothing
                If lCollection.Collection.TryGetValue(aCompChar & "@" & aNodeCharId, lCacheEntry) Then
                    lResult = lCacheEntry.Desc
                ElseIf lCollection.Collection.TryGetValue("@" & aNodeCharId, lCacheEntry) Then
                    lResult = lCacheEntry.Desc
                Else
                    ' The pattern "*@N" matches every key ending in "@N". Single succeeds only
                    ' when exactly one key matches; with zero or several matches it throws, and
                    ' the catch scans the keys as patterns instead.
                    Try
                        lCollectionName = "*@" & aNodeCharId
                        lResult = lCollection.Collection.Single(Function(p) p.Key Like lCollectionName).Value.Desc
                    Catch ex As Exception
                        lCollectionName = aCompChar & "@" & aNodeCharId
                        For Each lPair As KeyValuePair(Of String, CCacheEntry) In lCollection.Collection
                            ' Each stored key is turned into a pattern: "@@" becomes "*". Example:
                            ' key "AB@@@N" becomes "AB*@N", and the lookup "ABC@N" is Like it. Any
                            ' ?, # or [ in a key also acts as a Like wildcard.
                            Dim lId As String = lPair.Key.Replace("@@", "*")

                            ' A key with a leading "@" is a generic entry; prefixing "*" lets "@N"
                            ' match any compared characteristic, such as "X@N".
                            If lId.StartsWith("@", StringComparison.InvariantCulture) Then
                                lId = "*" & lId
                            End If

                            ' The first match in dictionary enumeration order wins; if nothing
                            ' matches, lResult keeps UNKNOWN_VALUE.
                            If lCollectionName Like lId Then
                                lResult = lPair.Value.Desc
                                Exit For
                            End If
                        Next
                    End Try
                End If
            Else
                ' Here the requested aCompChar is the pattern. Example: "@X" becomes "*@X", so
                ' "*@X@N" matches a stored key such as "A@X@N"; "@@X" becomes "**X@N".
                Dim lPattern As String = aCompChar.Replace("@@", "*")
                If aCompChar.StartsWith("@", StringComparison.InvariantCulture) Then
                    lPattern = "*" & lPattern
                End If

                lCollectionName = lPattern & "@" & aNodeCharId

                For Each lPair As KeyValuePair(Of String, CCacheEntry) In lCollection.Collection
                    If lPair.Key Like lCollectionName Then
                        lResult = lPair.Value.Desc
                        Exit For
                    End If
                Next
            End If
        End If

        GetText = lResult
    End Function

    ''' <summary>
    ''' All four ids must be non-empty, but the value itself may be anything, including Nothing. An
    ''' entry with the same four ids is updated in place, so at most one entry exists per
    ''' combination.
    ''' </summary>
    Public Sub AddAttributeValue(aAspectId As String, aCharId As String, aValueId As String, aAttributeId As String, aAttributeValue As String)

        If String.IsNullOrEmpty(aAspectId) Then
            Throw New ArgumentException("Parameter aAspectId is empty string or nothing", "aAspectId")
        End If

        If String.IsNullOrEmpty(aCharId) Then
            Throw New ArgumentException("Parameter aCharId is empty string or nothing", "aCharId")
        End If

        If String.IsNullOrEmpty(aValueId) Then
            Throw New ArgumentException("Parameter aValueId is empty string or nothing", "aValueId")
        End If

        If String.IsNullOrEmpty(aAttributeId) Then
            Throw New ArgumentException("Parameter is empty string or nothing", "aAttributeId")
        End If

        Dim lAttributeEntry As CAttributeEntry

        lAttributeEntry = m_Attributes.SingleOrDefault(Function(p) String.Compare(p.AspectId, aAspectId, StringComparison.InvariantCulture) = 0 AndAlso String.Compare(p.CharId, aCharId, StringComparison.InvariantCulture) = 0 AndAlso String.Compare(p.ValueId, aValueId, StringComparison.InvariantCulture) = 0 AndAlso String.Compare(p.AttributeId, aAttributeId, StringComparison.InvariantCulture) = 0)

        If lAttributeEntry IsNot Nothing Then
            lAttributeEntry.AttributeValue = aAttributeValue
        Else
            m_Attributes.Add(New CAttributeEntry() With {.AspectId = aAspectId, .CharId = aCharId, .ValueId = aValueId, .AttributeId = aAttributeId, .AttributeValue = aAttributeValue})
        End If
    End Sub

    ''' <summary>
    ''' Arguments are not checked; stored ids are never Nothing or empty, so such arguments simply
    ''' find nothing and give UNKNOWN_VALUE. A stored Nothing value is returned as Nothing.
    ''' </summary>
    Public Function GetAttributeValue(aAspectId As String, aCharId As String, aValueId As String, aAttributeId As String) As String

        Dim lAttributeEntry As CAttributeEntry

        GetAttributeValue = UNKNOWN_VALUE

        lAttributeEntry = m_Attributes.SingleOrDefault(Function(p) String.Compare(p.AspectId, aAspectId, StringComparison.InvariantCulture) = 0 AndAlso String.Compare(p.CharId, aCharId, StringComparison.InvariantCulture) = 0 AndAlso String.Compare(p.ValueId, aValueId, StringComparison.InvariantCulture) = 0 AndAlso String.Compare(p.AttributeId, aAttributeId, StringComparison.InvariantCulture) = 0)

        If lAttributeEntry IsNot Nothing Then
            GetAttributeValue = lAttributeEntry.AttributeValue
        End If

    End Function

    ''' <summary>
    ''' Creates the workbook storage object when it is missing, so the overload below never receives
    ''' Nothing from here.
    ''' </summary>
    Friend Sub Save()

        If Globals.ThisWorkbook.CachedValuesStorage Is Nothing Then
            Globals.ThisWorkbook.CachedValuesStorage = New CCacheValuesXml()
        End If

        Save(Globals.ThisWorkbook.CachedValuesStorage)
    End Sub

    Friend Sub Save(aCacheValues As CCacheValuesXml)

        If aCacheValues Is Nothing Then
            Throw New ArgumentNullException("aCacheValues", "Parameter aCacheValues is nothing.")
        End If

        m_Log.Info("Save: BEGIN")

        ' Clearing first makes the storage mirror the cache exactly, including entries removed
        ' since the last save.
        aCacheValues.TextValues.Clear()
        aCacheValues.AttributeValues.Clear()

        For Each lNameValue As KeyValuePair(Of String, CNamedCollection) In m_Texts
            Dim lNamedCollectionXml As CCacheNamedCollectionXml

            lNamedCollectionXml = New CCacheNamedCollectionXml()
            lNamedCollectionXml.Name = lNameValue.Value.Name

            For Each lCacheEntry As KeyValuePair(Of String, CCacheEntry) In lNameValue.Value.Collection
                Dim lCacheEntryXml As CCacheEntryXml = New CCacheEntryXml()

                lCacheEntryXml.Id = lCacheEntry.Value.Id
                lCacheEntryXml.Desc = lCacheEntry.Value.Desc

                lNamedCollectionXml.Collection.Add(lCacheEntryXml)
            Next

            aCacheValues.TextValues.Add(lNamedCollectionXml)
        Next

        For Each lAttributeValue As CAttributeEntry In m_Attributes
            Dim lAttributeValueXml As CCacheAttributeValueXml

            lAttributeValueXml = New CCacheAttributeValueXml() With {
                .AspectId = lAttributeValue.AspectId,
                .CharId = lAttributeValue.CharId,
                .ValueId = lAttributeValue.ValueId,
                .AttributeId = lAttributeValue.AttributeId,
                .AttributeValue = lAttributeValue.AttributeValue
            }

            aCacheValues.AttributeValues.Add(lAttributeValueXml)
        Next

        m_Log.Info("Save: DONE")
    End Sub

    ''' <summary>
    ''' Passes the workbook storage as it is; when it is Nothing, the cache just ends up empty.
    ''' </summary>
    Friend Sub Load()
        Load(Globals.ThisWorkbook.CachedValuesStorage)
    End Sub


    Friend Sub Load(aCacheValues As CCacheValuesXml)

        m_Log.Info("Load BEGIN")

        ' Both stores are emptied before the Nothing check, so loading from Nothing still discards
        ' the current contents.
        m_Texts.Clear()
        m_Attributes.Clear()

        If aCacheValues IsNot Nothing Then
            For Each lNamedCollectionXml As CCacheNamedCollectionXml In aCacheValues.TextValues
                Dim lNamedCollection As CNamedCollection

                lNamedCollection = New CNamedCollection(lNamedCollectionXml.Name, DEFAULT_COLLECTION_SIZE)

                For Each lCacheEntryXml As CCacheEntryXml In lNamedCollectionXml.Collection
                    Dim lCacheEntry As CCacheEntry = New CCacheEntry()

                    lCacheEntry.Id = lCacheEntryXml.Id
                    lCacheEntry.Desc = lCacheEntryXml.Desc

                    ' Dictionary.Add throws on a duplicate or Nothing Id within one collection; a
                    ' repeated collection name is instead overwritten by the indexer below, so the
                    ' last one wins.
                    lNamedCollection.Collection.Add(lCacheEntry.Id, lCacheEntry)
                Next

                m_Texts(lNamedCollection.Name) = lNamedCollection
            Next

            For Each lCacheAttributeValueXml As CCacheAttributeValueXml In aCacheValues.AttributeValues
                ' Goes through AddAttributeValue, so stored entries with an empty id throw and
                ' duplicates merge into one entry, the last value winning.
                AddAttributeValue(lCacheAttributeValueXml.AspectId, lCacheAttributeValueXml.CharId, lCacheAttributeValueXml.ValueId, lCacheAttributeValueXml.AttributeId, lCacheAttributeValueXml.AttributeValue)
            Next
        End If

        m_Log.Info("Load DONE")
    End Sub


    Public Sub Clear()
        m_Texts.Clear()
        m_Attributes.Clear()

        m_Log.Debug("Clear DONE")
    End Sub

    ''' <summary>
    ''' Diagnostic summary with one line per collection; the attribute count is appended directly
    ''' after the last collection line, with no line break before it.
    ''' </summary>
    Public Overrides Function ToString() As String
        Dim lStringBuilder As New Text.StringBuilder

        lStringBuilder.Append("#collection=")
        lStringBuilder.Append(m_Texts.Count.ToString(System.Globalization.CultureInfo.InvariantCulture))

        For Each lTextValue As KeyValuePair(Of String, CNamedCollection) In m_Texts
            lStringBuilder.AppendLine()

            lStringBuilder.Append("  name=")
            lStringBuilder.Append(lTextValue.Value.Name)
            lStringBuilder.Append(" #items=")
            lStringBuilder.Append(lTextValue.Value.Collection.Count)
        Next

        lStringBuilder.Append("#attributeValues=")
        lStringBuilder.Append(m_Attributes.Count.ToString(System.Globalization.CultureInfo.InvariantCulture))

        Return lStringBuilder.ToString()
    End Function

#End Region

#Region " methods - private "


#End Region

End Class
