' Holds the settings of one job: its name, the aspect and characteristic ids, the lists of
' dependencies and value ids, the usage type, the operation to run, and the macro, target,
' worksheet and From/To strings it uses. AssignTo copies all of these onto another job, so a job
' can be edited as a copy and written back.
#Region " Option Statements "

Option Explicit On
Option Infer Off
Option Strict On

#End Region

Imports System.Collections.Generic
Imports SAPConsBase

''' <summary>
''' Represents a complete job including reference to characteristic, possible characteristic to value dependencies and selected macro or print area.
''' </summary>
''' <remarks></remarks>
Friend Class CJob

    ''' <summary>
    ''' The two lists are created once and never replaced; the properties below hand out these same
    ''' instances, so callers change a job's dependencies and value ids by editing the lists
    ''' directly.
    ''' </summary>
    Private ReadOnly m_Dependencies As New List(Of CCharIdValueId)
    Private ReadOnly m_ValueIds As New List(Of String)

#Region "Properties"


    Public Property Name() As String

    Public Property AspectId() As String

    Public Property CharId() As String

    Public ReadOnly Property Dependencies() As IList(Of CCharIdValueId)
        Get
            Return m_Dependencies
        End Get
    End Property

    Public ReadOnly Property ValueIds() As IList(Of String)
        Get
            Return m_ValueIds
        End Get
    End Property

    Public Property UsageType() As UsageType

#End Region

    Public Property Operation As OperationType


    Public Property IsCell() As Boolean


    Public Property Macro() As String

    Public Property Target() As String

    Public Property WorksheetName() As String

    Public Property From() As String

    Public Property [To]() As String


    Public Enum OperationType
        PrintWorkbook
        PrintWorksheet
        PrintPages
        Save
        ExecuteMacro
    End Enum

#Region "Methods"

    ''' <summary>
    ''' Overwrites every property of aJob with this job's values and throws ArgumentNullException
    ''' when aJob is Nothing.
    ''' </summary>
    Public Sub AssignTo(ByVal aJob As CJob)

        If aJob Is Nothing Then
            Throw New ArgumentNullException("aJob", "Parameter aJob is nothing")
        End If

        aJob.Name = Name
        aJob.AspectId = AspectId
        aJob.CharId = CharId

        ' Clearing before AddRange replaces the target's entries instead of appending to them; the
        ' target keeps its own list objects, so adding to or removing from one job's lists later
        ' does not change the other job's lists.
        aJob.m_Dependencies.Clear()
        aJob.m_Dependencies.AddRange(m_Dependencies)

        aJob.m_ValueIds.Clear()
        aJob.m_ValueIds.AddRange(m_ValueIds)

        aJob.UsageType = UsageType
        aJob.Operation = Operation
        aJob.IsCell = IsCell

        aJob.Macro = Macro
        aJob.Target = Target
        aJob.WorksheetName = WorksheetName
        aJob.From = From
        aJob.To = [To]

    End Sub

#End Region

End Class
