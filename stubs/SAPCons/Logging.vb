' Stands in for the logging part of the maker's SAPConsBase library (SAPConsBase.Logging, .Logging.Core).
Imports System.IO
Imports SAPConsBase.Configuration
Imports SAPConsBase.Logging.Core

Namespace SAPConsBase.Logging.Core
    ''' <summary>A logging level; loggers write messages at or above their level.</summary>
    Public Class CLevel
        Public Shared ReadOnly All As New CLevel("ALL", "All", 0)
        Public Shared ReadOnly Performance As New CLevel("PERF", "Performance", 10)
        Public Shared ReadOnly Debug As New CLevel("DEBUG", "Debug", 20)
        Public Shared ReadOnly Info As New CLevel("INFO", "Info", 30)
        Public Shared ReadOnly Warn As New CLevel("WARN", "Warn", 40)
        Public Shared ReadOnly [Error] As New CLevel("ERROR", "Error", 50)
        Public Shared ReadOnly Off As New CLevel("OFF", "Off", Integer.MaxValue)

        Private Sub New(aName As String, aDisplayName As String, aValue As Integer)
            Name = aName
            DisplayName = aDisplayName
            Value = aValue
        End Sub

        Public ReadOnly Property Name As String
        Public ReadOnly Property DisplayName As String
        Public ReadOnly Property Value As Integer

        ''' <summary>The level of that name; Off when the name is unknown.</summary>
        Public Shared Function Parse(aName As String) As CLevel
            For Each mLevel As CLevel In {All, Performance, Debug, Info, Warn, [Error]}
                If String.Equals(mLevel.Name, aName, StringComparison.OrdinalIgnoreCase) Then Return mLevel
            Next
            Return Off
        End Function

        Public Shared Operator =(a As CLevel, b As CLevel) As Boolean
            Return If(a Is Nothing, b Is Nothing, b IsNot Nothing AndAlso a.Value = b.Value)
        End Operator

        Public Shared Operator <>(a As CLevel, b As CLevel) As Boolean
            Return Not a = b
        End Operator

        Public Overrides Function Equals(obj As Object) As Boolean
            Return TypeOf obj Is CLevel AndAlso Me = DirectCast(obj, CLevel)
        End Function

        Public Overrides Function GetHashCode() As Integer
            Return Value
        End Function

        Public Overrides Function ToString() As String
            Return Name
        End Function
    End Class

    ''' <summary>Appender that writes text lines into a file (named by its type in the logger settings).</summary>
    Public Class CTxtFileRollingAppender
        Private Const MaxSize As Long = 10L * 1024 * 1024
        Private ReadOnly m_File As String

        Public Sub New(aFile As String)
            m_File = aFile
        End Sub

        Public Sub Append(aLine As String)
            SyncLock GetType(CTxtFileRollingAppender)
                Directory.CreateDirectory(Path.GetDirectoryName(Path.GetFullPath(m_File)))
                If File.Exists(m_File) AndAlso New FileInfo(m_File).Length > MaxSize Then File.Copy(m_File, m_File & ".1", True) : File.Delete(m_File)
                File.AppendAllText(m_File, aLine & Environment.NewLine)
            End SyncLock
        End Sub
    End Class
End Namespace

Namespace SAPConsBase.Logging
    Public Interface ILogger
        ReadOnly Property Name As String
    End Interface

    Public Interface ILog
        Inherits ILogger
        Sub Debug(aMessage As Object, Optional aException As Exception = Nothing)
        Sub Info(aMessage As Object, Optional aException As Exception = Nothing)
        Sub Warn(aMessage As Object, Optional aException As Exception = Nothing)
        Sub [Error](aMessage As Object, Optional aException As Exception = Nothing)
        Sub Perf(aMessage As Object, Optional aException As Exception = Nothing)
        ReadOnly Property IsErrorEnabled As Boolean
    End Interface

    ''' <summary>A named logger; its level and file come from the logger settings CLogManager applies.</summary>
    Public Class CLogger
        Implements ILog

        Private ReadOnly m_Source As String

        Friend Sub New(aName As String, aSource As String)
            Name = aName
            m_Source = aSource
        End Sub

        Public ReadOnly Property Name As String Implements ILogger.Name

        Public ReadOnly Property IsErrorEnabled As Boolean Implements ILog.IsErrorEnabled
            Get
                Return CLogManager.IsEnabled(Name, CLevel.Error)
            End Get
        End Property

        Public Sub Debug(aMessage As Object, Optional aException As Exception = Nothing) Implements ILog.Debug
            Write(CLevel.Debug, aMessage, aException)
        End Sub

        Public Sub Info(aMessage As Object, Optional aException As Exception = Nothing) Implements ILog.Info
            Write(CLevel.Info, aMessage, aException)
        End Sub

        Public Sub Warn(aMessage As Object, Optional aException As Exception = Nothing) Implements ILog.Warn
            Write(CLevel.Warn, aMessage, aException)
        End Sub

        Public Sub [Error](aMessage As Object, Optional aException As Exception = Nothing) Implements ILog.Error
            Write(CLevel.Error, aMessage, aException)
        End Sub

        Public Sub Perf(aMessage As Object, Optional aException As Exception = Nothing) Implements ILog.Perf
            Write(CLevel.Performance, aMessage, aException)
        End Sub

        Private Sub Write(aLevel As CLevel, aMessage As Object, aException As Exception)
            Try
                If Not CLogManager.IsEnabled(Name, aLevel) Then Return
                Dim mLine As String = String.Format("{0:yyyy-MM-dd HH:mm:ss.fff};{1};{2};{3}", Date.Now, aLevel.Name, m_Source, aMessage)
                If aException IsNot Nothing Then mLine &= ";" & aException.ToString()
                CLogManager.AppenderFor(Name).Append(mLine)
            Catch
                ' logging never throws
            End Try
        End Sub
    End Class

    ''' <summary>Hands out loggers and applies the logger settings (CSettings.LoadLoggerConfig).</summary>
    Public Class CLogManager
        Private Shared m_Section As CLoggerConfigSection

        ''' <summary>The log file written when the settings name none: BelriRen.log in the settings folder.</summary>
        Public Shared ReadOnly Property DefaultLogFile As String
            Get
                Return Path.Combine(CSettings.SettingsFolder, "BelriRen.log")
            End Get
        End Property

        ''' <summary>The logger of a class; it follows the settings of the logger named after the class's assembly.</summary>
        Public Shared Function GetLogger(aType As Type) As CLogger
            Return New CLogger(aType.Assembly.GetName().Name, aType.FullName)
        End Function

        ''' <summary>A logger with settings of its own name (ACCESS_LOGGER, SAPR3_LOGGER).</summary>
        Public Shared Function GetLogger(aName As String) As CLogger
            Return New CLogger(aName, aName)
        End Function

        Public Shared Sub ConfigureInteractiveExcel(Optional aSection As CLoggerConfigSection = Nothing)
            m_Section = If(aSection, CSettings.LoadLoggerConfig())
        End Sub

        Public Shared Sub ResetConfiguration()
            m_Section = Nothing
        End Sub

        Private Shared ReadOnly Property Section As CLoggerConfigSection
            Get
                If m_Section Is Nothing Then m_Section = CSettings.LoadLoggerConfig()
                Return m_Section
            End Get
        End Property

        Friend Shared Function IsEnabled(aLoggerName As String, aLevel As CLevel) As Boolean
            Dim mElement As CLoggerConfigLoggerElement = Section.Loggers.GetLoggerConfigElement(aLoggerName)
            Dim mLevel As CLevel = If(mElement IsNot Nothing AndAlso mElement.Level.Value IsNot Nothing, mElement.Level.Value, Section.RootLogger.Level.Value)
            Return mLevel IsNot Nothing AndAlso mLevel <> CLevel.Off AndAlso aLevel.Value >= mLevel.Value
        End Function

        Friend Shared Function AppenderFor(aLoggerName As String) As CTxtFileRollingAppender
            Dim mElement As CLoggerConfigLoggerElement = Section.Loggers.GetLoggerConfigElement(aLoggerName)
            Dim mRef As String = If(mElement IsNot Nothing AndAlso Not String.IsNullOrEmpty(mElement.AppenderRef.Value), mElement.AppenderRef.Value, Section.RootLogger.AppenderRef.Value)
            Dim mAppender As CLoggerConfigAppenderElement = Section.Appenders.GetAppender(mRef)
            Return New CTxtFileRollingAppender(If(mAppender Is Nothing OrElse String.IsNullOrEmpty(mAppender.File.Value), DefaultLogFile, mAppender.File.Value))
        End Function
    End Class
End Namespace
