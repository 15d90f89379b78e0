' Stands in for the settings store of the maker's SAPConsBase library (SAPConsBase.Configuration): all sections are
' kept in one per-user XML file, Settings.xml in CSettings.SettingsFolder, created with defaults when missing.
Imports System.ComponentModel
Imports System.Configuration
Imports System.IO
Imports System.Xml.Linq
Imports System.Xml.Serialization

Namespace SAPConsBase.Configuration
    ''' <summary>Loads the settings sections; each is saved through its CurrentConfiguration.</summary>
    Public Class CSettings
        Private Const SettingsFileName As String = "Settings.xml"

        ''' <summary>Per-user folder of settings, log and stand-in data: %BELRIREN_HOME% or ApplicationData/BelriRen.</summary>
        Public Shared ReadOnly Property SettingsFolder As String
            Get
                Dim mFolder As String = Environment.GetEnvironmentVariable("BELRIREN_HOME")
                If String.IsNullOrEmpty(mFolder) Then mFolder = Path.Combine(Environment.GetFolderPath(Environment.SpecialFolder.ApplicationData), "BelriRen")
                Directory.CreateDirectory(mFolder)
                Return mFolder
            End Get
        End Property

        Public Shared Function LoadOptionsSettings() As COptionsConfigSection
            Return Load().Options
        End Function

        Public Shared Function LoadHierNodeColorsSettings() As CHierNodeConfigSection
            Return Load().HierNodeColors
        End Function

        Public Shared Function LoadTextSettings() As CTextConfigSection
            Return Load().WorkbookTextDefault
        End Function

        Public Shared Function LoadLogonSettingsConfig() As CLogonConfigSection
            Return Load().Logon
        End Function

        Public Shared Function LoadAccessSettings() As CAccessConfigSection
            Return Load().Access
        End Function

        Public Shared Function LoadLoggerConfig() As CLoggerConfigSection
            Return Load().Logger
        End Function

        ''' <summary>The global parameters (preset values per aspect) of one system.</summary>
        Public Shared Function LoadGlobalParametersSettings(aSystemId As String) As CGlobalParameterConfigSection
            Return Load().GlobalParameters
        End Function

        Private Shared ReadOnly Property SettingsFile As String
            Get
                Return Path.Combine(SettingsFolder, SettingsFileName)
            End Get
        End Property

        Friend Shared Function Load() As CSettingsFile
            SyncLock GetType(CSettings)
                If File.Exists(SettingsFile) Then
                    Using mStream As New FileStream(SettingsFile, FileMode.Open, FileAccess.Read)
                        Return DirectCast(New XmlSerializer(GetType(CSettingsFile)).Deserialize(mStream), CSettingsFile)
                    End Using
                End If
                Dim mDefaults As New CSettingsFile()
                Write(mDefaults)
                Return mDefaults
            End SyncLock
        End Function

        Friend Shared Sub Write(aFile As CSettingsFile)
            SyncLock GetType(CSettings)
                Using mStream As New FileStream(SettingsFile, FileMode.Create, FileAccess.Write)
                    Call New XmlSerializer(GetType(CSettingsFile)).Serialize(mStream, aFile)
                End Using
            End SyncLock
        End Sub

        Friend Shared Function ToText(aValue As Object) As String
            If aValue Is Nothing Then Return Nothing
            If TypeOf aValue Is Logging.Core.CLevel Then Return aValue.ToString()
            Return TypeDescriptor.GetConverter(aValue).ConvertToInvariantString(aValue)
        End Function

        Friend Shared Function FromText(aText As String, aType As Type) As Object
            If String.IsNullOrEmpty(aText) Then Return If(aType Is GetType(String), aText, Nothing)
            If aType Is GetType(Logging.Core.CLevel) Then Return Logging.Core.CLevel.Parse(aText)
            Return TypeDescriptor.GetConverter(aType).ConvertFromInvariantString(aText)
        End Function
    End Class

    ''' <summary>Saves one section into the settings file, leaving the other sections as they are stored.</summary>
    Public Class CConfiguration
        Private ReadOnly m_Section As CConfigSection

        Friend Sub New(aSection As CConfigSection)
            m_Section = aSection
        End Sub

        Public Sub Save(aMode As ConfigurationSaveMode)
            Dim mFile As CSettingsFile = CSettings.Load()
            For Each mProperty In GetType(CSettingsFile).GetProperties()
                If mProperty.PropertyType Is m_Section.GetType() Then mProperty.SetValue(mFile, m_Section)
            Next
            CSettings.Write(mFile)
        End Sub
    End Class

    Public MustInherit Class CConfigSection
        <XmlIgnore> Public ReadOnly Property CurrentConfiguration As CConfiguration
            Get
                Return New CConfiguration(Me)
            End Get
        End Property
    End Class

    ''' <summary>A setting with a typed Value, stored as text.</summary>
    Public Class CValueElement(Of T)
        Public Sub New()
        End Sub

        Public Sub New(aValue As T)
            Value = aValue
        End Sub

        <XmlIgnore> Public Property Value As T

        <XmlText> Public Property Text As String
            Get
                Return CSettings.ToText(Value)
            End Get
            Set(value As String)
                Try
                    Me.Value = DirectCast(CSettings.FromText(value, GetType(T)), T)
                Catch ex As Exception
                    Me.Value = Nothing
                End Try
            End Set
        End Property
    End Class

    Public Class CElementList(Of T)
        Inherits List(Of T)
    End Class

    ''' <summary>The stored settings file: one member per section.</summary>
    <XmlRoot("BelriRenSettings")> Public Class CSettingsFile
        Public Property Options As New COptionsConfigSection
        Public Property HierNodeColors As New CHierNodeConfigSection
        Public Property WorkbookTextDefault As New CTextConfigSection
        Public Property Logon As New CLogonConfigSection
        Public Property Access As New CAccessConfigSection
        Public Property Logger As New CLoggerConfigSection
        Public Property GlobalParameters As New CGlobalParameterConfigSection
    End Class

    Public Class TxtBackup
        ''' <summary>The default texts of the section, shipped with the library: the program texts of the data set, read once.</summary>
        Private Shared ReadOnly m_DefaultTexts As New Lazy(Of XElement)(Function() XElement.Load(CSapSystem.DefaultDataSetFile))

        ''' <summary>The text saved for aTextId in the text section (loaded when Nothing), else its default text, else aTextId &amp; ": TEXT_NOT_FOUND".</summary>
        Public Shared Function TextBackup(aTextId As String, aSection As CTextConfigSection) As String
            Dim mSection As CTextConfigSection = If(aSection, CSettings.LoadTextSettings())
            Dim mText As CTextElement = mSection.Texts.Find(Function(t) t.Id = aTextId)
            Return If(mText Is Nothing, CSapSystem.ProgramText(m_DefaultTexts.Value, aTextId), mText.Text)
        End Function
    End Class
End Namespace
