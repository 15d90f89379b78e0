' Keeps the jobs the user has defined in one list and treats the job name as the key. AddJob
' refuses a second job with a name already present, and GetJob and RemoveJob by name look jobs up
' with the same culture-invariant, case-sensitive comparison. Jobs exposes the internal list
' itself as a read-only sequence.
#Region " Option Statements "

Option Explicit On
Option Infer Off
Option Strict On

#End Region

Imports System.Collections.Generic
Imports SAPConsBase.Logging

''' <summary>
''' Represents a collection of the jobs defined by the user. 
''' </summary>
Friend Class CJobCollection


    Private Shared ReadOnly m_Log As ILog = CLogManager.GetLogger(GetType(CJobCollection))

    Private ReadOnly m_Jobs As New List(Of CJob)

#Region "Properties"

    Public ReadOnly Property Jobs() As IEnumerable(Of CJob)
        Get
            Return m_Jobs
        End Get
    End Property

#End Region

#Region "Methods"

    Public Sub AddJob(ByVal aJob As CJob)

        If aJob Is Nothing Then
            Throw New ArgumentNullException("aJob", "Parameter aJob is nothing.")
        End If

        ' The comparison is case-sensitive, so with a job "Print" already stored, adding "print"
        ' compares non-zero and is accepted, while adding "Print" again throws
        ' ApplicationException.
        If m_Jobs.Any(Function(p) String.Compare(p.Name, aJob.Name, StringComparison.InvariantCulture) = 0) Then
            Throw New ApplicationException("Job with name """ & aJob.Name & """ already exists.")
        End If

        m_Jobs.Add(aJob)

    End Sub


    ''' <summary>
    ''' Returns Nothing when no job has the given name.
    ''' </summary>
    Public Function GetJob(ByVal aJobId As String) As CJob

        Return m_Jobs.SingleOrDefault(Function(p) String.Compare(p.Name, aJobId, StringComparison.InvariantCulture) = 0)

    End Function

    ''' <summary>
    ''' Removes by reference, not by name; returns False when this exact instance is not in the
    ''' list.
    ''' </summary>
    Public Function RemoveJob(ByVal aJob As CJob) As Boolean

        If aJob Is Nothing Then
            Throw New ArgumentNullException("aJob", "Parameter aJob is nothing.")
        End If

        Return m_Jobs.Remove(aJob)

    End Function

    ''' <summary>
    ''' Looks the job up by name first and returns False when none matches; a Nothing name matches
    ''' only a job whose Name is Nothing.
    ''' </summary>
    Public Function RemoveJob(ByVal aJobName As String) As Boolean

        Dim lv_Removed As Boolean = False
        Dim lv_Job As CJob

        lv_Job = m_Jobs.SingleOrDefault(Function(p) String.Compare(p.Name, aJobName, StringComparison.InvariantCulture) = 0)
        If lv_Job IsNot Nothing Then
            lv_Removed = m_Jobs.Remove(lv_Job)
        End If

        Return lv_Removed

    End Function


    Public Sub Clear()
        m_Jobs.Clear()
    End Sub

    Public Sub Load()
    End Sub


    Public Sub Save()
    End Sub

    Public Sub Load(ByVal aStructureCollectionXml As CJobCollectionXml)

        m_Jobs.Clear()

    End Sub

    Public Sub Save(ByVal aStructureCollectionXml As CJobCollectionXml)
    End Sub


#End Region

End Class
