''' <summary>
''' Saved through XML serialization. A property equal to its DefaultValue is not written, and a
''' missing element keeps the value from construction.
''' </summary>
<Serializable()>
Public Class CMatrixHeaderXml
    ' Mandatory Elements - Element are mandatory when define their data type or default value is fully relevant

    Public Property SheetCodeName As String
    Public Property MatrixName As String
    ' OutputRow.
    ' The row index of the first Header row in the Excel sheet
    <ComponentModel.DefaultValue(0)>
    Public Property OutputRow As Integer
    ' OutputCol.
    ' The Column Index of the first data column (of Component Id or Value Id or Display data) in the Excel Sheet
    <ComponentModel.DefaultValue(0)>
    Public Property OutputCol As Integer

    Public Property AspectId As String

    <ComponentModel.DefaultValue(False)>
    Public Property IsReturnUnit As Boolean

    'Upload data in SAP,
    '   If true (applicable for Only Input Matrix Type)
    '       We will block and do action for inputs
    '           -. block already uploaded/posted cells
    <ComponentModel.DefaultValue(False)>
    Public Property IsForUpload As Boolean

    <ComponentModel.DefaultValue(0)>
    Public Property ScalingFactor As Integer
    '0 Default
    '1 AllSigns
    '2 PositiveOnly
    '3 ReverseSigns
    '4 NegativeOnly
    <ComponentModel.DefaultValue(0)>
    Public Property SignHandling As SAPConsBase.SignHandlingType

    'CharIDs
    <Xml.Serialization.XmlArray("Characteristics")>
    <Xml.Serialization.XmlArrayItem("Characteristic", GetType(CCharacteristicXml))>
    Public Property Characteristics As New List(Of CCharacteristicXml)

    'ProcessingMode
    '0 = ProcessingModeType.ReadOnly 
    '1 = ProcessingModeType.CheckOnly 
    '2 = ProcessingModeType.PrepareExpand'  INACTIVE 
    '3 = ProcessingModeType.DataInput
    <ComponentModel.DefaultValue(0)>
    Public Property InteractiveMode As SAPConsBase.MatrixModeType

    ' User, date and time of the last XML Update
    Public Property UserName As String
    Public Property SystemName As String
    ''' <summary>
    ''' No DefaultValue, so this is always written.
    ''' </summary>
    Public Property TimeLastUpdate As Date

    ' Default Value in Setting, no need to save in the XML, actually used to update the Setting if Save as Copy
    <ComponentModel.DefaultValue(False)>
    Public Property CanDisplayEmptyRow As Boolean
    <ComponentModel.DefaultValue(False)>
    Public Property CanDisplayEmptyCol As Boolean
    <ComponentModel.DefaultValue(False)>
    Public Property CanAddDefaults As Boolean
    <ComponentModel.DefaultValue(False)>
    Public Property IsPostEmpty As Boolean


    ''' <summary>
    ''' No DefaultValue, so this is always written, even at the enum's zero value.
    ''' </summary>
    Public Property UpdateMode As SAPConsBase.UpdateModeType
    <ComponentModel.DefaultValue(False)>
    Public Property CanDoPreparation As Boolean


    ' Parameters below are not actually used, but maintained for legacy reason
    ' LastMessageMode
    '0 = MessageModeType.None
    '1 = MessageModeType.ByLine
    '2 = MessageModeType.Block
    <ComponentModel.DefaultValue(0)>
    Public Property LastMessageMode As SAPConsBase.MessageModeType

End Class
