' Holds the options form's disposal logic and the private state its other partial parts share,
' including a read-only parent window handle, fonts, the options configuration section and the
' last bound lookup list and value.
Imports System.Drawing.Text
Imports System.ComponentModel
Imports SAPConsBase
Imports SAPConsBase.Configuration
Imports SAPConsBase.Extension
Imports SAPConsBase.Logging

<Global.Microsoft.VisualBasic.CompilerServices.DesignerGenerated()> _
Partial Friend Class frmOptions
    Inherits System.Windows.Forms.Form

    'Das Formular überschreibt den Löschvorgang, um die Komponentenliste zu bereinigen.
    <System.Diagnostics.DebuggerNonUserCode()> _
    Protected Overrides Sub Dispose(ByVal Disposing As Boolean)
        ' Components are released only on an explicit Dispose call, not from a finalizer, and only
        ' if the designer created the container.
        If Disposing AndAlso components IsNot Nothing Then
            components.Dispose()
        End If
        ' The base Form cleanup runs in every case.
        MyBase.Dispose(Disposing)
    End Sub

    'Wird vom Windows Form-Designer benötigt.
    Private components As System.ComponentModel.IContainer


#Region "Private/Protected Member"
    Private Shared ReadOnly m_Log As ILog = CLogManager.GetLogger(GetType(frmOptions))

    Private ReadOnly m_OriginalParenthWnd As Int32

    Private m_AspectID As String
    Private m_fixedFont As Font
    Private m_variableFont As Font
    Private m_OptionsSection As COptionsConfigSection

    ' enable modification detection
    Private m_LastBidningSource As List(Of CLookupData(Of String, String))
    Private m_LastSelectedValue As String

#End Region

End Class
