' Stands in for the settings sections of the maker's SAPConsBase library (SAPConsBase.Configuration).
Imports System.Drawing
Imports System.Xml.Serialization
Imports SAPConsBase.Logging.Core

Namespace SAPConsBase.Configuration
    Public Class COptionsConfigSection
        Inherits CConfigSection
        Public Property FontZoom As New CValueElement(Of Integer)(100)
        Public Property FixedFont As New CValueElement(Of Font)
        Public Property VariableFont As New CValueElement(Of Font)
        Public Property IsRefreshDisabled As New CValueElement(Of Boolean)(False)
        Public Property IsRequestImportOfData As New CValueElement(Of Boolean)(False)
        Public Property RequestImportMessageType As New CValueElement(Of MessageType)(MessageType.Inform)
        Public Property IsCheckEmptyDataArea As New CValueElement(Of Boolean)(False)
        Public Property CheckEmptyDataAreaMessageType As New CValueElement(Of MessageType)(MessageType.Inform)
        Public Property MaxListLength As New CValueElement(Of Integer)(0)
        Public Property CanPresetReferences As New CValueElement(Of Boolean)(False)
        Public Property CanUseEmptyCellsForAggregation As New CValueElement(Of Boolean)(False)
    End Class

    Public Class CHierNodeConfigColorElement
        <XmlAttribute> Public Property Level As Integer
        <XmlIgnore> Public Property Color As Color = Color.Transparent

        <XmlAttribute("Color")> Public Property ColorText As String
            Get
                Return CSettings.ToText(Color)
            End Get
            Set(value As String)
                Color = If(String.IsNullOrEmpty(value), Color.Transparent, DirectCast(CSettings.FromText(value, GetType(Color)), Color))
            End Set
        End Property
    End Class

    Public Class CHierNodeColorCollection
        Inherits List(Of CHierNodeConfigColorElement)

        ''' <summary>The colour stored for a hierarchy level; Transparent when none.</summary>
        Public Function GetColorForLevel(aLevel As Integer) As Color
            Dim mElement As CHierNodeConfigColorElement = Find(Function(e) e.Level = aLevel)
            Return If(mElement Is Nothing, Color.Transparent, mElement.Color)
        End Function
    End Class

    Public Class CHierNodeConfigSection
        Inherits CConfigSection
        Public Property IndentBy As New CValueElement(Of Integer)(2)
        Public ReadOnly Property HierNodeColors As New CHierNodeColorCollection
    End Class

    Public Class CTextElement
        <XmlAttribute> Public Property Id As String
        <XmlText> Public Property Text As String
    End Class

    ''' <summary>The backup texts (section WorkbookTextDefault) shown while no system is connected.</summary>
    Public Class CTextConfigSection
        Inherits CConfigSection
        Public ReadOnly Property Texts As New List(Of CTextElement)

        Public Sub SetText(aId As String, aText As String)
            Dim mElement As CTextElement = Texts.Find(Function(t) t.Id = aId)
            If mElement Is Nothing Then
                mElement = New CTextElement With {.Id = aId}
                Texts.Add(mElement)
            End If
            mElement.Text = aText
        End Sub
    End Class

    Public Class CLogonConfigElement
        Public Property Title As String
        Public Property LogonType As LogonType
        Public Property LogonSubtype As LogonSubtype
        Public Property User As String
        Public Property Id As String
        Public Property Language As String
        Public Property Codepage As String
        Public Property Client As String
        Public Property Group As String
        Public Property Server As String
        Public Property Number As String
        Public Property GWHost As String
        Public Property GWService As String
        Public Property SNCName As String
        Public Property SAProuter As String
    End Class

    Public Class CLogonConfigSection
        Inherits CConfigSection
        Public ReadOnly Property LogonSettings As New CElementList(Of CLogonConfigElement)
    End Class

    Public Class CAccessConfigElement
        Public Property User As String
        ''' <summary>Default database: the stand-in's data set file.</summary>
        Public Property Database As String = CSapSystem.DefaultDataSetFile
    End Class

    Public Class CAccessConfigSection
        Inherits CConfigSection
        Public Property AccessElement As New CAccessConfigElement
    End Class

    Public Class CLoggerConfigAppenderElement
        Public Property Name As String
        Public Property Type As String
        Public Property File As New CValueElement(Of String)
    End Class

    Public Class CLoggerConfigLoggerElement
        Public Property Name As String
        Public Property Level As New CValueElement(Of CLevel)
        Public Property AppenderRef As New CValueElement(Of String)
    End Class

    Public Class CLoggerRootElement
        Public Property Level As New CValueElement(Of CLevel)(CLevel.Off)
        Public Property AppenderRef As New CValueElement(Of String)("")
    End Class

    Public Class CAppenderCollection
        Inherits List(Of CLoggerConfigAppenderElement)

        Public Function GetAppender(aName As String) As CLoggerConfigAppenderElement
            Return Find(Function(a) a.Name = aName)
        End Function
    End Class

    Public Class CLoggerCollection
        Inherits List(Of CLoggerConfigLoggerElement)

        Public Function GetLoggerConfigElement(aName As String) As CLoggerConfigLoggerElement
            Return Find(Function(l) l.Name = aName)
        End Function
    End Class

    Public Class CLoggerConfigSection
        Inherits CConfigSection
        Public Property RootLogger As New CLoggerRootElement
        Public ReadOnly Property Appenders As New CAppenderCollection
        Public ReadOnly Property Loggers As New CLoggerCollection
        Public Property CanLogNCO As New CValueElement(Of Boolean)(False)
        Public Property CanDebugABAP As New CValueElement(Of Boolean)(False)
    End Class

    Public Class CGlobalParameterConfigCharacteristicElement
        Public Property CharId As String
        Public Property ValueId As String
        Public Property ValueDesc As String
    End Class

    Public Class CGlobalParameterConfigAspectElement
        Public Property AspectId As String
        Public Property SystemId As String
        Public ReadOnly Property CharacteristicCollection As New CElementList(Of CGlobalParameterConfigCharacteristicElement)

        Public Function GetCharacteristic(aCharId As String) As CGlobalParameterConfigCharacteristicElement
            Return CharacteristicCollection.Find(Function(c) c.CharId = aCharId)
        End Function
    End Class

    Public Class CGlobalParameterConfigSection
        Inherits CConfigSection
        Public ReadOnly Property GlobalParameters As New CElementList(Of CGlobalParameterConfigAspectElement)

        Public Function GetAspect(aAspectId As String, aSystemId As String) As CGlobalParameterConfigAspectElement
            Return GlobalParameters.Find(Function(a) a.AspectId = aAspectId AndAlso a.SystemId = aSystemId)
        End Function
    End Class
End Namespace
