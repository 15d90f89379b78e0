' Holds per-session message settings for the options form in the nested COption class. Each of the
' five properties stores its value and then raises PropertyChanged with its own name, so bound
' controls or listeners are told of every change. No setter compares old and new values, so
' assigning an unchanged value still raises the event.
Option Explicit On

Imports System.ComponentModel
Imports SAPConsBase
Imports SAPConsBase.DllConstants
Imports SAPConsBase.CDBRelatedConstants
Imports SAPConsBase.CSAPLSConstants
Imports SAPConsR3
Imports SAPConsR3.CConvBase
Imports SAPConsR3.CSystem
Imports SAPConsAccess
Imports SAPConsBase.Logging
Imports SAPConsBase.Configuration

Partial Friend Class frmOptions
	Inherits System.Windows.Forms.Form

	
	#Region "Class COption for current session only"
	
	Public Class COption
		Implements INotifyPropertyChanged
		
		Private m_MsgModeSet As MessageModeType
		Public Property MsgModeSet() As MessageModeType
			Get
				Return m_MsgModeSet
			End Get
			Set(ByVal Value As MessageModeType)
				m_MsgModeSet = Value
				' The literal passed here must match the property name exactly, or listeners
				' filtering by name will miss the update.
				NotifyPropertyChanged("MsgModeSet")
			End Set
		End Property
		
		Private m_MsgModeGet As MessageModeType
		Public Property MsgModeGet() As MessageModeType
			Get
				Return m_MsgModeGet
			End Get
			Set(ByVal value As MessageModeType)
				m_MsgModeGet = value
				NotifyPropertyChanged("MsgModeGet")
			End Set
		End Property
		
		Private m_MsgShow As MessageType
		Public Property MsgShow() As MessageType
			Get
				Return m_MsgShow
			End Get
			Set(ByVal value As MessageType)
				m_MsgShow = value
				NotifyPropertyChanged("MsgShow")
			End Set
		End Property
		
		Private m_MsgTypeRI As MessageType
		Public Property MsgTypeRI() As MessageType
			Get
				Return m_MsgTypeRI
			End Get
			Set(ByVal value As MessageType)
				m_MsgTypeRI = value
				NotifyPropertyChanged("MsgTypeRI")
			End Set
		End Property
		
		Private m_MsgTypeCEDA As MessageType
		Public Property MsgTypeCEDA() As MessageType
			Get
				Return m_MsgTypeCEDA
			End Get
			Set(ByVal value As MessageType)
				m_MsgTypeCEDA = value
				NotifyPropertyChanged("MsgTypeCEDA")
			End Set
		End Property
		
		''' <summary>
		''' Declared with the sender and PropertyChangedEventArgs signature required by
		''' INotifyPropertyChanged, so binding code can subscribe through the interface.
		''' </summary>
		Public Event PropertyChanged(ByVal Sender As Object, ByVal e As PropertyChangedEventArgs) Implements System.ComponentModel.INotifyPropertyChanged.PropertyChanged
		
		Protected Sub NotifyPropertyChanged(ByVal info As String)
			' Sends Me as the sender; RaiseEvent does nothing when no handler is attached.
			RaiseEvent PropertyChanged(Me, New PropertyChangedEventArgs(info))
		End Sub
	End Class
	
	#End Region
End Class
