' Stands in for the SAP system behind the maker's connectors: serves one data set (data/SAPData.xml or the file
' given at an Access logon) and keeps the key-figure records written to it in a file in CSettings.SettingsFolder.
Imports System.IO
Imports System.Xml.Linq
Imports SAPConsBase.Configuration

Namespace SAPConsBase
    ''' <summary>The SAP system stand-in: master data, texts and key-figure records of one data set.</summary>
    Public Class CSapSystem
        Private Const NotFound As String = ": TEXT_NOT_FOUND"
        Private ReadOnly m_Data As XElement
        Private ReadOnly m_Store As XElement

        ''' <summary>The system last logged on to (for tests: its Calls and Records).</summary>
        Public Shared Property Current As CSapSystem

        ''' <summary>Data set shipped beside the assembly or the program (data/SAPData.xml); %BELRIREN_SAPDATA% overrides it.</summary>
        Public Shared ReadOnly Property DefaultDataSetFile As String
            Get
                Dim mFile As String = Environment.GetEnvironmentVariable("BELRIREN_SAPDATA")
                If Not String.IsNullOrEmpty(mFile) Then Return mFile
                mFile = Path.Combine(Path.GetDirectoryName(GetType(CSapSystem).Assembly.Location), "data", "SAPData.xml")
                Return If(File.Exists(mFile), mFile, Path.Combine(AppDomain.CurrentDomain.BaseDirectory, "data", "SAPData.xml"))
            End Get
        End Property

        ''' <summary>The systems of the default data set (the stand-in's saplogon list).</summary>
        Public Shared Function SystemList() As IEnumerable(Of XElement)
            Return XElement.Load(DefaultDataSetFile).Elements("System").ToList()
        End Function

        ''' <summary>Opens a data set; the written records go to SAPData.&lt;aStoreName&gt;.xml in the settings folder.</summary>
        Public Sub New(aDataSetFile As String, aStoreName As String)
            If Not File.Exists(aDataSetFile) Then Throw New FileNotFoundException("Data set not found: " & aDataSetFile, aDataSetFile)
            m_Data = XElement.Load(aDataSetFile)
            StoreFile = Path.Combine(CSettings.SettingsFolder, "SAPData." & String.Join("_", aStoreName.Split(Path.GetInvalidFileNameChars())) & ".xml")
            m_Store = If(File.Exists(StoreFile), XElement.Load(StoreFile), New XElement("Records", m_Data.Elements("Data")))
        End Sub

        Public ReadOnly Property StoreFile As String
        ''' <summary>The calls received (name and main arguments), for tests.</summary>
        Public ReadOnly Property Calls As New List(Of String)

        ''' <summary>The key-figure records of an aspect: one R element per record, an attribute per characteristic and value.</summary>
        Public Function Records(aAspectId As String) As IEnumerable(Of XElement)
            Return m_Store.Elements("Data").Where(Function(d) CStr(d.Attribute("aspect")) = aAspectId).Elements("R")
        End Function

        Public Function CheckUser(aUser As String, aPassword As String, Optional aReplay As Boolean = False) As Boolean
            Return m_Data.Elements("User").Any(Function(u) String.Equals(CStr(u.Attribute("name")), aUser, StringComparison.OrdinalIgnoreCase) AndAlso (aReplay OrElse CStr(u.Attribute("password")) = aPassword))
        End Function

        Public Function ProgramText(aTextId As String) As String
            Return ProgramText(m_Data, aTextId)
        End Function

        ''' <summary>The program text aTextId of a data set, else aTextId &amp; ": TEXT_NOT_FOUND".</summary>
        Friend Shared Function ProgramText(aData As XElement, aTextId As String) As String
            Dim mText As XElement = aData.Elements("Text").FirstOrDefault(Function(t) CStr(t.Attribute("id")) = aTextId)
            Return If(mText Is Nothing, aTextId & NotFound, mText.Value)
        End Function

        Public ReadOnly Property Description As String
            Get
                Return CStr(m_Data.Attribute("description"))
            End Get
        End Property

        Public ReadOnly Property Version As String
            Get
                Return CStr(m_Data.Attribute("version"))
            End Get
        End Property

#Region "Metadata"
        Private Function AspectElement(aAspectId As String) As XElement
            Dim mAspect As XElement = m_Data.Elements("Aspect").FirstOrDefault(Function(a) CStr(a.Attribute("id")) = aAspectId)
            If mAspect Is Nothing Then Throw New ArgumentException(String.Format("Aspect {0} does not exist", aAspectId))
            Return mAspect
        End Function

        Private Function CharElement(aCharId As String) As XElement
            Return m_Data.Elements("Char").First(Function(c) CStr(c.Attribute("id")) = aCharId)
        End Function

        Private Shared Function Flag(aElement As XElement, aName As String) As Boolean
            Return CStr(aElement.Attribute(aName)) = "true"
        End Function

        Public Function Aspects() As List(Of CAspectInstance)
            Return m_Data.Elements("Aspect").Select(Function(a) Aspect(CStr(a.Attribute("id")))).ToList()
        End Function

        Public Function Aspect(aAspectId As String) As CAspectInstance
            Dim mAspect As XElement = AspectElement(aAspectId)
            Return New CAspectInstance With {.AspectID = aAspectId, .AspectDescription = CStr(mAspect.Attribute("description")),
                .HasMassInterface = Flag(mAspect, "mass"), .NoPost = Flag(mAspect, "noPost"), .NoPivot = Flag(mAspect, "noPivot"),
                .NoSets = Flag(mAspect, "noSets"), .NoHierarchies = Flag(mAspect, "noHierarchies"), .NoAttributes = Flag(mAspect, "noAttributes"),
                .NoValidate = Flag(mAspect, "noValidate"), .UpdateModes = UpdateModeType.ValueUpdate}
        End Function

        ''' <summary>The characteristics of an aspect in display order.</summary>
        Public Function Chars(aAspectId As String) As List(Of CCharDefinition)
            Dim mAspect As XElement = AspectElement(aAspectId)
            Return mAspect.Elements("Use").Select(Function(u)
                                                      Dim mChar As XElement = CharElement(CStr(u.Attribute("char")))
                                                      Return New CCharDefinition With {.CharId = CStr(mChar.Attribute("id")), .Description = CStr(mChar.Attribute("description")),
                                                        .IsVisible = CStr(u.Attribute("visible")) <> "false", .IsSummable = Flag(u, "summable"), .IsNewGroup = Flag(u, "newGroup"),
                                                        .HasSingle = True, .HasSet = mChar.Elements("Set").Any() AndAlso Not Flag(mAspect, "noSets"),
                                                        .HasHierarchy = mChar.Elements("Hierarchy").Any() AndAlso Not Flag(mAspect, "noHierarchies"),
                                                        .HasAttribute = mChar.Elements("Attribute").Any() AndAlso Not Flag(mAspect, "noAttributes"),
                                                        .LazyCompound = LazyCompoundType.Standard, .TextTypes = TextTypes.Short Or TextTypes.Medium Or TextTypes.Long}
                                                  End Function).ToList()
        End Function

        ''' <summary>The characteristics aCharId is compounded with, in compound order.</summary>
        Public Function Deps(aCharId As String) As List(Of String)
            Dim mDeps As String = CStr(CharElement(aCharId).Attribute("deps"))
            Return If(String.IsNullOrEmpty(mDeps), New List(Of String), mDeps.Split(","c).ToList())
        End Function
#End Region

#Region "Master data"
        Private Shared Function TextOf(aValue As XElement, aTextType As TextType) As String
            Select Case aTextType
                Case TextType.Technical, TextType.ValueId
                    Return CStr(aValue.Attribute("id"))
                Case TextType.Short
                    Return CStr(aValue.Attribute("short"))
                Case TextType.Key, TextType.Long, TextType.LongText, TextType.BO_TEXT_LONG, TextType.CharacteristicLong
                    ' Key (= None): F4 on a key cell lists the values with the descriptions that the menus' list (LongText) shows.
                    Return CStr(aValue.Attribute("long"))
                Case Else
                    Return CStr(aValue.Attribute("medium"))
            End Select
        End Function

        ''' <summary>Whether a value's compound ("v1@v2", in Deps order) fits the dependency values given (empty = any).</summary>
        Private Function FitsDeps(aCharId As String, aValue As XElement, aDeps As IEnumerable(Of CCharIdValueId)) As Boolean
            Dim mDeps As List(Of String) = Deps(aCharId)
            Dim mParts As String() = If(CStr(aValue.Attribute("compound")), "").Split("@"c)
            For Each mDep As CCharIdValueId In If(aDeps, Enumerable.Empty(Of CCharIdValueId)())
                Dim i As Integer = mDeps.IndexOf(mDep.CharId)
                If i >= 0 AndAlso Not String.IsNullOrEmpty(mDep.ValueId) AndAlso (i >= mParts.Length OrElse mParts(i) <> mDep.ValueId) Then Return False
            Next
            Return True
        End Function

        Public Function Values(aCharId As String, aDeps As IEnumerable(Of CCharIdValueId), aTextType As TextType) As List(Of CValue)
            Return CharElement(aCharId).Elements("Value").Where(Function(v) FitsDeps(aCharId, v, aDeps)).Select(Function(v) ToValue(v, aTextType)).ToList()
        End Function

        Private Shared Function ToValue(aValue As XElement, aTextType As TextType) As CValue
            Dim mValue As New CValue(CStr(aValue.Attribute("id")), TextOf(aValue, aTextType))
            mValue.Text = If(String.IsNullOrEmpty(mValue.Description) OrElse mValue.Description = mValue.ValueId, mValue.ValueId, mValue.ValueId & " - " & mValue.Description)
            Return mValue
        End Function

        ''' <summary>The sets, hierarchies or attributes (aKind = Set, Hierarchy, Attribute) of a characteristic.</summary>
        Public Function Objects(aCharId As String, aKind As String) As List(Of CValue)
            Return CharElement(aCharId).Elements(aKind).Select(Function(o) New CValue(CStr(o.Attribute("id")), CStr(o.Attribute("text")))).ToList()
        End Function

        Private Function ObjectElement(aCharId As String, aKind As String, aId As String) As XElement
            Dim mObject As XElement = CharElement(aCharId).Elements(aKind).FirstOrDefault(Function(o) CStr(o.Attribute("id")) = aId)
            If mObject Is Nothing Then Throw New ArgumentException(String.Format("{0} {1} of {2} does not exist", aKind, aId, aCharId))
            Return mObject
        End Function

        Private Function ValueElement(aCharId As String, aValueId As String) As XElement
            Return CharElement(aCharId).Elements("Value").FirstOrDefault(Function(v) CStr(v.Attribute("id")) = aValueId)
        End Function

        Private Function SetMembers(aCharId As String, aSetId As String) As String()
            Return CStr(ObjectElement(aCharId, "Set", aSetId).Attribute("members")).Split(","c)
        End Function

        Public Function SetValues(aCharId As String, aSetId As String, aDeps As IEnumerable(Of CCharIdValueId), aTextType As TextType) As List(Of CValue)
            Return SetMembers(aCharId, aSetId).Select(Function(m) ValueElement(aCharId, m)).Where(Function(v) v IsNot Nothing AndAlso FitsDeps(aCharId, v, aDeps)).Select(Function(v) ToValue(v, aTextType)).ToList()
        End Function

        ''' <summary>The nodes of a hierarchy in pre-order; text nodes carry NodeCharId 0HIER_NODE, leaves are values of aCharId.</summary>
        Public Function HierarchyValues(aCharId As String, aHierId As String, aTextType As TextType, aLeavesOnly As Boolean) As List(Of CHryValue)
            Dim mResult As New List(Of CHryValue)
            For Each mNode As XElement In ObjectElement(aCharId, "Hierarchy", aHierId).Descendants()
                Dim mLeaf As Boolean = mNode.Name = "Leaf"
                If aLeavesOnly AndAlso Not mLeaf Then Continue For
                Dim mValue As XElement = If(mLeaf, ValueElement(aCharId, CStr(mNode.Attribute("id"))), Nothing)
                mResult.Add(New CHryValue With {.Value = CStr(mNode.Attribute("id")), .IsLeaf = mLeaf,
                    .ValueDesc = If(mValue Is Nothing, CStr(mNode.Attribute("text")), TextOf(mValue, aTextType)),
                    .HierLevel = mNode.Ancestors().Count() - 2, .NodeCharId = If(mLeaf, "", "0HIER_NODE"),
                    .ParentCharId = If(mNode.Parent.Name = "Node", "0HIER_NODE", ""), .CompoundChar = If(mValue Is Nothing, "", CStr(mValue.Attribute("compound")))})
            Next
            Return mResult
        End Function

        Public Function AttributeValue(aCharId As String, aAttrId As String, aValueId As String) As String
            Dim mValue As XElement = ObjectElement(aCharId, "Attribute", aAttrId).Elements("Value").FirstOrDefault(Function(v) CStr(v.Attribute("id")) = aValueId)
            Return If(mValue Is Nothing, "", mValue.Value)
        End Function
#End Region

#Region "Key-figure data"
        ''' <summary>Splits vectors into lines: the i-th Display vector of each characteristic belongs to line i, the others to all lines.</summary>
        Private Shared Function Lines(aVectors As IEnumerable(Of CVector)) As List(Of List(Of CVector))
            Dim mCommon As List(Of CVector) = aVectors.Where(Function(v) v.Direction <> DirectionType.Display).ToList()
            Dim mByChar = aVectors.Where(Function(v) v.Direction = DirectionType.Display).GroupBy(Function(v) v.CharId).Select(Function(g) g.ToList()).ToList()
            Dim mCount As Integer = If(mByChar.Count = 0, 1, mByChar.Max(Function(g) g.Count))
            Return Enumerable.Range(0, mCount).Select(Function(i) mCommon.Concat(mByChar.Where(Function(g) i < g.Count).Select(Function(g) g(i))).ToList()).ToList()
        End Function

        ''' <summary>The record values a vector accepts for its characteristic; Nothing = any value.</summary>
        Private Function Accepted(aVector As CVector) As ICollection(Of String)
            If String.IsNullOrEmpty(aVector.ValueId) OrElse aVector.ValueId = "*" Then Return Nothing
            If aVector.ValueId = "@@" Then Return {""}
            If aVector.IsSet Then Return SetMembers(aVector.CharId, aVector.ValueId)
            If aVector.IsNode AndAlso Not String.IsNullOrEmpty(aVector.HierId) Then
                Dim mNode As XElement = ObjectElement(aVector.CharId, "Hierarchy", aVector.HierId).Descendants().FirstOrDefault(Function(n) CStr(n.Attribute("id")) = aVector.ValueId)
                If mNode IsNot Nothing Then Return mNode.DescendantsAndSelf("Leaf").Select(Function(l) CStr(l.Attribute("id"))).ToList()
            End If
            Return {aVector.ValueId}
        End Function

        ''' <summary>Record filter of one line: characteristic -> accepted values (compound parts included).</summary>
        Private Function Filter(aAspectId As String, aLine As List(Of CVector)) As Dictionary(Of String, ICollection(Of String))
            Dim mChars As List(Of String) = Chars(aAspectId).Select(Function(c) c.CharId).ToList()
            Dim mFilter As New Dictionary(Of String, ICollection(Of String))
            For Each mVector As CVector In aLine
                If Not mChars.Contains(mVector.CharId) Then Throw New ArgumentException(String.Format("Characteristic {0} is not part of aspect {1}", mVector.CharId, aAspectId))
                Dim mAccepted As ICollection(Of String) = Accepted(mVector)
                mFilter(mVector.CharId) = mAccepted
                Dim mCompound As String = mVector.CompoundChar
                If String.IsNullOrEmpty(mCompound) AndAlso mAccepted IsNot Nothing AndAlso mAccepted.Count = 1 Then
                    Dim mValue As XElement = ValueElement(mVector.CharId, mAccepted.First())
                    If mValue IsNot Nothing Then mCompound = CStr(mValue.Attribute("compound"))
                End If
                If Not String.IsNullOrEmpty(mCompound) Then
                    Dim mDeps As List(Of String) = Deps(mVector.CharId)
                    Dim mParts As String() = mCompound.Split("@"c)
                    For i As Integer = 0 To Math.Min(mDeps.Count, mParts.Length) - 1
                        If Not mFilter.ContainsKey(mDeps(i)) Then mFilter(mDeps(i)) = {mParts(i)}
                    Next
                End If
            Next
            Return mFilter
        End Function

        Private Shared Function Fits(aRecord As XElement, aFilter As Dictionary(Of String, ICollection(Of String))) As Boolean
            Return aFilter.All(Function(f) f.Value Is Nothing OrElse f.Value.Contains(If(CStr(aRecord.Attribute(f.Key)), "")))
        End Function

        Private Function Decimals(aFilter As Dictionary(Of String, ICollection(Of String))) As Integer
            Dim mKeyFigures As ICollection(Of String) = Nothing
            Dim mValue As XElement = If(aFilter.TryGetValue("KEYFIG", mKeyFigures) AndAlso mKeyFigures IsNot Nothing AndAlso mKeyFigures.Count = 1, ValueElement("KEYFIG", mKeyFigures.First()), Nothing)
            Return If(mValue Is Nothing OrElse mValue.Attribute("decimals") Is Nothing, 2, CInt(mValue.Attribute("decimals")))
        End Function

        ''' <summary>Minus (Invert) turns the sign, on reading and writing alike, so that what is written reads back as
        ''' written; AsIs and Plus (the data set keeps no value with a reversed sign) leave it.</summary>
        Private Shared Function Signed(aValue As Decimal, aSign As SignHandlingType) As Decimal
            Return If(aSign = SignHandlingType.Minus, -aValue, aValue)
        End Function

        ''' <summary>Sums the key figure per line over the records fitting the line's vectors (see Lines).</summary>
        Public Function GetData(aAspectId As String, aSign As SignHandlingType, aSkipEmpty As Boolean, aVectors As IEnumerable(Of CVector)) As CGetDataResult
            Dim mLines As List(Of List(Of CVector)) = Lines(aVectors)
            Calls.Add(String.Format("GetData {0} lines={1}", aAspectId, mLines.Count))
            Dim mData As New List(Of CDataInstance)
            For i As Integer = 0 To mLines.Count - 1
                Dim mFilter = Filter(aAspectId, mLines(i))
                Dim mRecords As List(Of XElement) = Records(aAspectId).Where(Function(r) Fits(r, mFilter)).ToList()
                If aSkipEmpty AndAlso mRecords.Count = 0 Then Continue For
                Dim mDecimals As Integer = Decimals(mFilter)
                Dim mSum As Decimal = Signed(mRecords.Sum(Function(r) CDec(r.Attribute("value"))), aSign)
                mData.Add(New CDataInstance With {.Column = i, .DecimalPlaces = mDecimals, .Value = CDbl(Math.Round(mSum * CDec(10 ^ mDecimals)))})
            Next
            Return New CGetDataResult With {.Data = mData}
        End Function

        ''' <summary>Why a line cannot be written: "" when it can, else the reason; aUnknown tells a wrong value from a non-single one.</summary>
        Private Function LineError(aAspectId As String, aFilter As Dictionary(Of String, ICollection(Of String)), ByRef aUnknown As Boolean) As String
            For Each mEntry In aFilter
                If mEntry.Value Is Nothing OrElse mEntry.Value.Count <> 1 Then Return String.Format("{0}: no single value", mEntry.Key)
                Dim mValueId As String = mEntry.Value.First()
                If mValueId <> "" AndAlso ValueElement(mEntry.Key, mValueId) Is Nothing Then
                    aUnknown = True
                    Return String.Format("Value {0} of characteristic {1} does not exist", mValueId, mEntry.Key)
                End If
            Next
            Return ""
        End Function

        ''' <summary>The lines (indexes as in GetData) that SetData cannot write: aggregated or unknown values.</summary>
        Public Function GetNonUpdateable(aAspectId As String, aVectors As IEnumerable(Of CVector)) As List(Of Integer)
            Dim mLines As List(Of List(Of CVector)) = Lines(aVectors)
            Return Enumerable.Range(0, mLines.Count).Where(Function(i) LineError(aAspectId, Filter(aAspectId, mLines(i)), False) <> "").ToList()
        End Function

        ''' <summary>Writes each CDataInstance as the value of its line (Column = line index as in GetData): the records
        ''' fitting the line are replaced by one record. A test run checks only.</summary>
        Public Function SetData(aAspectId As String, aSign As SignHandlingType, aTestRun As Boolean, aVectors As IEnumerable(Of CVector), aData As IEnumerable(Of CDataInstance), ByRef aMessage As String) As SetDataResultType
            Dim mLines As List(Of List(Of CVector)) = Lines(aVectors)
            Calls.Add(String.Format("SetData {0} test={1} lines={2} values={3}", aAspectId, aTestRun, mLines.Count, aData.Count()))
            Dim mRequired = Chars(aAspectId).Where(Function(c) c.IsVisible AndAlso Not c.IsSummable).Select(Function(c) c.CharId)
            Dim mErrors As New List(Of String)
            Dim mSkipped As Integer = 0
            Dim mWrite As New List(Of KeyValuePair(Of Dictionary(Of String, ICollection(Of String)), Decimal))
            For Each mData As CDataInstance In aData
                Dim mFilter = Filter(aAspectId, If(mData.Column >= 0 AndAlso mData.Column < mLines.Count, mLines(mData.Column), mLines(0)))
                Dim mMissing As String = mRequired.FirstOrDefault(Function(c) Not mFilter.ContainsKey(c) AndAlso Not mFilter.Keys.Any(Function(k) Deps(k).Contains(c)))
                If mMissing IsNot Nothing Then
                    aMessage = String.Format("Required characteristic {0} is missing", mMissing)
                    Return SetDataResultType.MissingRequiredChar
                End If
                Dim mUnknown As Boolean = False
                Dim mError As String = LineError(aAspectId, mFilter, mUnknown)
                If mUnknown Then
                    mErrors.Add(String.Format("Line {0}: {1}", mData.Column + 1, mError))
                ElseIf mError <> "" Then
                    mSkipped += 1
                Else
                    mWrite.Add(New KeyValuePair(Of Dictionary(Of String, ICollection(Of String)), Decimal)(mFilter, Signed(CDec(mData.Value) / CDec(10 ^ mData.DecimalPlaces), aSign)))
                End If
            Next
            aMessage = String.Format("{0} written, {1} not updateable, {2} with errors", If(aTestRun, 0, mWrite.Count), mSkipped, mErrors.Count) & String.Concat(mErrors.Select(Function(e) Environment.NewLine & e))
            If aTestRun Then Return If(mErrors.Count = 0, SetDataResultType.AllVectorsTested, SetDataResultType.TestRunFaulty)
            Dim mTarget As XElement = m_Store.Elements("Data").FirstOrDefault(Function(d) CStr(d.Attribute("aspect")) = aAspectId)
            If mTarget Is Nothing Then
                mTarget = New XElement("Data", New XAttribute("aspect", aAspectId))
                m_Store.Add(mTarget)
            End If
            For Each mEntry In mWrite
                Dim mFilter = mEntry.Key
                mTarget.Elements("R").Where(Function(r) Fits(r, mFilter)).Remove()
                mTarget.Add(New XElement("R", mFilter.Select(Function(f) New XAttribute(f.Key, f.Value.First())), New XAttribute("value", mEntry.Value)))
            Next
            m_Store.Save(StoreFile)
            If mErrors.Count > 0 Then Return SetDataResultType.PartialUploadWithErrors
            Return If(mSkipped > 0, SetDataResultType.PartialUpload, SetDataResultType.AllVectorsUpLoaded)
        End Function
#End Region
    End Class
End Namespace
