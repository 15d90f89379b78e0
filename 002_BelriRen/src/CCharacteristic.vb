' Represents one characteristic: an identifier, a value, two user flags (IsConstant, IsDynamic)
' and descriptive metadata taken from a CCharDefinition. An instance is built from a definition
' (metadata only), from a saved CCharacteristicXml or from a bare id (value and flags only).
' AssignFromCharDef later fills in the metadata for the last two kinds. The five settable
' properties raise PropertyChanged only when the stored value actually differs. Write turns the
' state back into a CCharacteristicXml, and equality and hashing rest solely on CharId.
Imports System.ComponentModel
Imports System.Text
Imports SAPConsBase

Class CCharacteristic
    Implements INotifyPropertyChanged

#Region "Instance members"
    ''' <summary>
    ''' Assigned only in the constructors, so the key used by Equals and GetHashCode cannot change
    ''' while the instance sits in a hashed collection.
    ''' </summary>
    Private ReadOnly m_CharId As String = String.Empty
    Private m_CharDesc As String = String.Empty
    Private m_value As String = String.Empty
    Private m_isConstant As Boolean
    Private m_isRequired As Boolean
    Private m_isVisible As Boolean
    Private m_hasSingle As Boolean
    Private m_hasSets As Boolean
    Private m_hasHierarchies As Boolean
    Private m_hasAttributes As Boolean
    Private m_textTypes As TextTypes
    Private m_isNewGroup As Boolean
    Private m_lazyCompound As LazyCompoundType
    Private m_isDynamic As Boolean
    Private m_compoundChar As String = String.Empty
#End Region


#Region "Public Methods"
    ''' <summary>
    ''' Copies only metadata from the definition; Value and CompoundChar stay empty, and IsConstant
    ''' and IsDynamic stay False until set or copied via Assign.
    ''' </summary>
    Public Sub New(ByVal aCharDef As CCharDefinition)
        If (aCharDef Is Nothing) Then
            Throw New ArgumentNullException("aCharDef", "Parameter aCharDef is nothing")
        End If

        m_CharId = aCharDef.CharId
        m_CharDesc = aCharDef.Description
        ' Required means visible and not summable, e.g. IsVisible=True with IsSummable=True gives
        ' False, while IsVisible=True with IsSummable=False gives True.
        m_isRequired = aCharDef.IsVisible AndAlso Not aCharDef.IsSummable
        m_hasSingle = aCharDef.HasSingle
        m_hasSets = aCharDef.HasSet
        m_hasHierarchies = aCharDef.HasHierarchy
        m_hasAttributes = aCharDef.HasAttribute
        m_textTypes = aCharDef.TextTypes
        m_isNewGroup = aCharDef.IsNewGroup
        m_lazyCompound = aCharDef.LazyCompound
        m_isVisible = aCharDef.IsVisible
    End Sub

    ''' <summary>
    ''' Restores only id, value and the two flags; description, visibility and the Has* flags keep
    ''' their defaults until AssignFromCharDef runs. Id and Value are copied as they are, so a
    ''' Nothing in the XML object stays Nothing here.
    ''' </summary>
    Public Sub New(ByVal aCharacteristicXml As CCharacteristicXml)
        If (aCharacteristicXml Is Nothing) Then
            Throw New ArgumentNullException("aCharacteristicXml", "Parameter aCharacteristicXml is Nothing")
        End If

        m_CharId = aCharacteristicXml.Id
        m_value = aCharacteristicXml.Value
        m_isConstant = aCharacteristicXml.IsConstant
        m_isDynamic = aCharacteristicXml.IsDynamic
    End Sub

    ''' <summary>
    ''' An empty string is rejected as well as Nothing, both reported as ArgumentNullException.
    ''' </summary>
    Public Sub New(ByVal aCharId As String)
        If (String.IsNullOrEmpty(aCharId)) Then
            Throw New ArgumentNullException("aCharId", "Parameter aCharId is empty string or nothing")
        End If

        m_CharId = aCharId
    End Sub

    ''' <summary>
    ''' Refreshes metadata without touching the id, value or flags and without checking that
    ''' aCharDef.CharId matches this instance. Fields are written directly, so no PropertyChanged is
    ''' raised for these changes.
    ''' </summary>
    Public Sub AssignFromCharDef(ByVal aCharDef As CCharDefinition)
        If (aCharDef Is Nothing) Then
            Throw New ArgumentNullException("aCharDef", "Parameter aCharDef is nothing")
        End If

        m_CharDesc = aCharDef.Description
        m_isRequired = aCharDef.IsVisible AndAlso Not aCharDef.IsSummable
        m_hasSingle = aCharDef.HasSingle
        m_hasSets = aCharDef.HasSet
        m_hasHierarchies = aCharDef.HasHierarchy
        m_hasAttributes = aCharDef.HasAttribute
        m_textTypes = aCharDef.TextTypes
        m_isNewGroup = aCharDef.IsNewGroup
        m_lazyCompound = aCharDef.LazyCompound
        m_isVisible = aCharDef.IsVisible
    End Sub
#End Region

#Region "Properties"
    Public ReadOnly Property CharId() As String
        Get
            Return m_CharId
        End Get
    End Property

    Public Property CharDesc() As String
        Get
            Return m_CharDesc
        End Get
        Set(ByVal value As String)
            ' The comparison is case-sensitive under the invariant culture, so "abc" to "ABC"
            ' counts as a change and notifies, while an equal string returns early with no event.
            If (0 = String.Compare(value, m_CharDesc, False, Globalization.CultureInfo.InvariantCulture)) Then
                Return
            Else
                m_CharDesc = value

                NotifyPropertyChanged("CharDesc")
            End If
        End Set
    End Property

    Public Property Value() As String
        Get
            Return m_value
        End Get
        Set(ByVal value As String)
            If (0 = String.Compare(value, m_value, False, Globalization.CultureInfo.InvariantCulture)) Then
                Return
            Else
                m_value = value

                NotifyPropertyChanged("Value")
            End If
        End Set
    End Property

    Public Property IsConstant() As Boolean
        Get
            Return m_isConstant
        End Get
        Set(ByVal value As Boolean)
            ' Early return keeps listeners from being notified when the flag is set to the value
            ' it already has.
            If (value = m_isConstant) Then
                Return
            Else
                m_isConstant = value

                NotifyPropertyChanged("IsConstant")
            End If
        End Set
    End Property

    Public Property IsDynamic() As Boolean
        Get
            Return m_isDynamic
        End Get
        Set(ByVal value As Boolean)
            If (value = m_isDynamic) Then
                Return
            Else
                m_isDynamic = value

                NotifyPropertyChanged("IsDynamic")
            End If
        End Set
    End Property

    Public Property CompoundChar() As String
        Get
            Return m_compoundChar
        End Get
        Set(ByVal value As String)
            ' CompoundChar is only ever set through this property; no constructor or Write touches
            ' it.
            If (0 = String.Compare(value, m_compoundChar, False, Globalization.CultureInfo.InvariantCulture)) Then
                Return
            Else
                m_compoundChar = value

                NotifyPropertyChanged("CompoundChar")
            End If
        End Set
    End Property

    Public ReadOnly Property IsVisible() As Boolean
        Get
            Return m_isVisible
        End Get
    End Property

    Public ReadOnly Property HasSingle() As Boolean
        Get
            Return m_hasSingle
        End Get
    End Property

    Public ReadOnly Property HasSets() As Boolean
        Get
            Return m_hasSets
        End Get
    End Property

    Public ReadOnly Property HasHierarachies() As Boolean
        Get
            Return m_hasHierarchies
        End Get
    End Property

    Public ReadOnly Property HasAttributes() As Boolean
        Get
            Return m_hasAttributes
        End Get
    End Property

    Public ReadOnly Property TextTypes() As TextTypes
        Get
            Return m_textTypes
        End Get
    End Property

    Public ReadOnly Property IsNewGroup() As Boolean
        Get
            Return m_isNewGroup
        End Get
    End Property

    Public ReadOnly Property LazyCompound() As LazyCompoundType
        Get
            Return m_lazyCompound
        End Get
    End Property

    Public ReadOnly Property IsRequired() As Boolean
        Get
            Return m_isRequired
        End Get
    End Property


#End Region

#Region "Public Methods"

    ''' <summary>
    ''' Any object that is not a CCharacteristic compares unequal; otherwise only the ids are
    ''' compared, case-sensitively under the invariant culture.
    ''' </summary>
    Public Overrides Function Equals(ByVal obj As Object) As Boolean
        If (obj Is Nothing) Then
            Return False
        ElseIf (Object.ReferenceEquals(Me, obj)) Then
            Return True
        Else
            Dim item As CCharacteristic = TryCast(obj, CCharacteristic)
            If (item Is Nothing) Then
                Return False
            Else
                Return (0 = String.Compare(Me.m_CharId, item.m_CharId, StringComparison.InvariantCulture))
            End If
        End If
    End Function

    Public Overloads Function Equals(ByVal aCharacteristic As CCharacteristic) As Boolean
        If (aCharacteristic Is Nothing) Then
            Return False
        Else
            Return (0 = String.Compare(m_CharId, aCharacteristic.m_CharId, StringComparison.InvariantCulture))
        End If
    End Function

    ''' <summary>
    ''' Lets a characteristic be matched against its definition by id alone, with the same
    ''' comparison as the other overloads.
    ''' </summary>
    Public Overloads Function Equals(ByVal aCharDef As CCharDefinition) As Boolean
        If (aCharDef Is Nothing) Then
            Return False
        Else
            Return 0 = String.Compare(m_CharId, aCharDef.CharId, StringComparison.InvariantCulture)
        End If
    End Function

    ''' <summary>
    ''' m_CharId can only be Nothing when built from a CCharacteristicXml whose Id was Nothing; that
    ''' case hashes to 0.
    ''' </summary>
    Public Overrides Function GetHashCode() As Integer
        If (m_CharId Is Nothing) Then
            Return 0
        Else
            Return m_CharId.GetHashCode()
        End If
    End Function

    ''' <summary>
    ''' Only id, value and the two flags are persisted; description and the other metadata come back
    ''' later through AssignFromCharDef.
    ''' </summary>
    Public Function Write(Optional ByVal aSapWorkbook As ThisWorkbook = Nothing) As CCharacteristicXml
        Dim charXml As New CCharacteristicXml

        charXml.Id = Me.CharId
        charXml.Value = Me.Value
        charXml.IsConstant = Me.IsConstant
        charXml.IsDynamic = Me.IsDynamic

        ' RefersTo is filled only when a workbook is passed and it reports Value as a referenced
        ' range; otherwise it stays Nothing.
        If (Not aSapWorkbook Is Nothing AndAlso aSapWorkbook.IsRangeReferenced(Me.Value)) Then
            charXml.RefersTo = aSapWorkbook.GetReferencedRangeAddress(Me.Value)
        End If

        Return charXml
    End Function

    ''' <summary>
    ''' Produces a comma-joined line, e.g. CharId "A", Value "10", IsConstant True, IsDynamic False,
    ''' IsVisible True gives "A,10,True,False,True", with ",address" appended when the workbook
    ''' resolves Value to a range. An empty or Nothing CharId yields an empty string.
    ''' </summary>
    Public Overloads Function ToString(Optional ByVal aWorkbook As ThisWorkbook = Nothing) As String
        If (String.IsNullOrEmpty(CharId)) Then
            Return String.Empty
        End If

        Dim str As New StringBuilder(4096)
        str.Append(CharId)
        str.Append(","c)
        str.Append(Value)
        str.Append(","c)
        str.Append(IsConstant)
        str.Append(","c)
        str.Append(IsDynamic)
        str.Append(","c)
        str.Append(IsVisible)

        If (Not aWorkbook Is Nothing AndAlso aWorkbook.IsRangeReferenced(Me.Value)) Then
            str.Append(","c)
            str.Append(aWorkbook.GetReferencedRangeAddress(Me.Value))
        End If

        Return str.ToString()
    End Function

    ''' <summary>
    ''' Goes through the property setters, so each field that really changes raises its own
    ''' PropertyChanged; aCharacteristic must not be Nothing, since it is dereferenced without a
    ''' check.
    ''' </summary>
    Public Sub Assign(ByVal aCharacteristic As CCharacteristic)
        Me.Value = aCharacteristic.Value
        Me.IsConstant = aCharacteristic.IsConstant
        Me.IsDynamic = aCharacteristic.IsDynamic
    End Sub

#End Region

#Region "INotifyPropertyChanged Members"

    Public Event PropertyChanged(ByVal obj As Object, ByVal p As PropertyChangedEventArgs) Implements INotifyPropertyChanged.PropertyChanged

    ''' <summary>
    ''' info is the property name passed to listeners, matching the names used by the setters above.
    ''' </summary>
    Protected Sub NotifyPropertyChanged(ByVal info As String)
        RaiseEvent PropertyChanged(Me, New PropertyChangedEventArgs(info))
    End Sub

#End Region

End Class

''' <summary>
''' Plain data carrier written by CCharacteristic.Write and read by the CCharacteristicXml
''' constructor; within this class, RefersTo is only written, never read back.
''' </summary>
<Serializable()> _
Public Class CCharacteristicXml
#Region "Properties"

    ''' <summary>
    ''' Characteristic Id 
    ''' </summary>
    Public Property Id() As String
    ''' <summary>
    ''' Characteristic Value
    ''' </summary>
    Public Property Value() As String
    ''' <summary>
    ''' Is the characteristic constant?
    ''' </summary>
    <System.ComponentModel.DefaultValue(False)> _
    Public Property IsConstant() As Boolean
    ''' <summary>
    ''' Is the characteristic dynamic (I.e, does its value change CalculationComplete)?
    ''' </summary>
    <System.ComponentModel.DefaultValue(False)> _
    Public Property IsDynamic() As Boolean
    ''' <summary>
    ''' Points to a cell including a formula, whose value should be assigned to this characteristic
    ''' </summary>
    Public Property RefersTo() As String

#End Region

End Class
