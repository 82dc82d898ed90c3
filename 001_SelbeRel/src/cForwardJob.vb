' Manages one forwarding job: a listening TCP endpoint (ctlTcpRcp), a client control object
' (cRcpSvrCtrl), forwarding parameters, and the data connections opened through the job.
' TieDataConnection attaches each cDataConnection, and its four event subscriptions send that
' connection's events back to this class. Those events update this job's row in
' frmMain.ForwardJobTable and fill a bounded list of network errors. Incoming TCP requests on the
' listener are checked against the client's whitelist and rejected through bOk when no entry
' matches. On evDispose the listener is disconnected, every tied connection is detached and
' disposed, and the row is removed.
Imports System.Text
Imports TelveRen
Imports MellaVik.MellaVik

Public Class cForwardJob
    Inherits cMideViaClass

    ''' <summary>
    ''' Upper bound used by AnnounceNetworkErrorHandler to trim m_loNetworkErrors.
    ''' </summary>
    Private Const cnstSizeErrorBuffer As Integer = 100
    ''' <summary>
    ''' Shared by all instances and raised in every constructor, so the first job gets index 1, the
    ''' second 2, and indices are never reused.
    ''' </summary>
    Private Shared sh_iCnt As Integer = 0
    Private ReadOnly m_iIdx As Integer
    ''' <summary>
    ''' This job's row in frmMain.ForwardJobTable, assigned from outside through oRow; every handler
    ''' below passes it to the table, so it should be set before connections are tied.
    ''' </summary>
    Private m_oRow As DataGridViewRow
    Private m_oRcpSvrCtrl As cRcpSvrCtrl
    Private m_sServerIpa As String
    Private ReadOnly m_oForwardJobParams As cForwardJobParams
    ''' <summary>
    ''' Declared WithEvents so evCheckIpAddress reaches m_oTcpRcpListen_evCheckIpAddress.
    ''' </summary>
    Private WithEvents m_oTcpRcpListen As ctlTcpRcp
    ''' <summary>
    ''' Connections tied through TieDataConnection; an entry leaves on its evDisposed or when this
    ''' job is disposed.
    ''' </summary>
    Private ReadOnly m_loDataConnections As List(Of cDataConnection) = New List(Of cDataConnection)
    ''' <summary>
    ''' Errors reported by tied connections, oldest first, read by DisplayNetworkErrors.
    ''' </summary>
    Private ReadOnly m_loNetworkErrors As List(Of cNetworkError) = New List(Of cNetworkError)

    Public Sub New(ByVal oRcpSvrCtrl As cRcpSvrCtrl, ByVal sServerIpa As String, ByVal oForwardJobParams As cForwardJobParams, ByVal oTcpRcpListen As ctlTcpRcp)

        ' increase counter
        sh_iCnt += 1
        m_iIdx = sh_iCnt

        ' initialize class attributes
        m_oRcpSvrCtrl = oRcpSvrCtrl
        m_sServerIpa = sServerIpa
        m_oForwardJobParams = oForwardJobParams
        m_oTcpRcpListen = oTcpRcpListen

    End Sub

    Private Sub cForwardJob_evDispose() Handles Me.evDispose

        ' close server socket
        If Not m_oTcpRcpListen Is Nothing Then
            m_oTcpRcpListen.Disconnect()
        End If

        '  close all Data connections
        For Each ocDataConnection In m_loDataConnections
            ' Handlers are removed before Dispose so that an evDisposed raised during Dispose
            ' cannot reach DataConnectionDisposedHandler, which would remove from the list being
            ' enumerated here and make the For Each fail.
            RemoveHandler ocDataConnection.evDataConnectionEstablished, AddressOf DataConnectionEstablishedHandler
            RemoveHandler ocDataConnection.evAnnounceNetworkError, AddressOf AnnounceNetworkErrorHandler
            RemoveHandler ocDataConnection.evSelectForwardJob, AddressOf SelectForwardJobHandler
            RemoveHandler ocDataConnection.evDisposed, AddressOf DataConnectionDisposedHandler
            ocDataConnection.Dispose()
        Next

        ' delete row from Forward Job table
        If MideVia_IsFormLoaded("frmMain") Then frmMain.ForwardJobTable.Remove(m_oRow)

    End Sub

    Public WriteOnly Property oRow As DataGridViewRow
        Set(value As DataGridViewRow)
            m_oRow = value
        End Set
    End Property

    Public ReadOnly Property Index As Integer
        Get
            Return m_iIdx
        End Get
    End Property

    Public Property RcpSvrCtrl As cRcpSvrCtrl
        Get
            Return m_oRcpSvrCtrl
        End Get
        Set(value As cRcpSvrCtrl)
            m_oRcpSvrCtrl = value
        End Set
    End Property

    Public ReadOnly Property TcpRcpListen As ctlTcpRcp
        Get
            Return m_oTcpRcpListen
        End Get
    End Property

    Public Property ServerIpa As String
        Get
            Return m_sServerIpa
        End Get
        Set(value As String)
            m_sServerIpa = value
        End Set
    End Property

    Public ReadOnly Property Params As cForwardJobParams
        Get
            Return m_oForwardJobParams
        End Get
    End Property

    Public Overrides Function ToString() As String

        ' Describes the path listener, then client, then destination; it dereferences
        ' m_oRcpSvrCtrl, its TcpInfo and m_oTcpRcpListen, so all of them must be set when this is
        ' called.
        Return "FJ[" & m_iIdx & "]@CC[" & m_oRcpSvrCtrl.Index & "] --> " & System.Environment.MachineName & "@" & m_oTcpRcpListen.LocalHost & "(" & m_oTcpRcpListen.LocalIP & "):" & m_oForwardJobParams.ServerPort & " -" & m_oRcpSvrCtrl.TcpStatusSymbol & "-> " & m_oRcpSvrCtrl.RemoteMachineName & "@" & m_oRcpSvrCtrl.TcpInfo.RemoteDnsName & "(" & m_oRcpSvrCtrl.TcpInfo.RemoteIpa & ") --> " & m_oForwardJobParams.DstIpa & ":" & m_oForwardJobParams.DstPort

    End Function

    ''' <summary>
    ''' The four subscriptions route the connection's events to this job's row and error buffer; the
    ''' list entry makes it count in DataConnectionCount and get disposed with the job.
    ''' </summary>
    Public Sub TieDataConnection(ByVal oDataConnection As cDataConnection)
        AddHandler oDataConnection.evDataConnectionEstablished, AddressOf DataConnectionEstablishedHandler
        AddHandler oDataConnection.evAnnounceNetworkError, AddressOf AnnounceNetworkErrorHandler
        AddHandler oDataConnection.evSelectForwardJob, AddressOf SelectForwardJobHandler
        AddHandler oDataConnection.evDisposed, AddressOf DataConnectionDisposedHandler
        m_loDataConnections.Add(oDataConnection)
    End Sub

    Public Sub SelectClient()
        frmMain.ClientTable.SelectRow(m_oRcpSvrCtrl)
    End Sub

    Public Sub ResetNetworkErrors()
        m_loNetworkErrors.Clear()
    End Sub

    Public Sub DisplayNetworkErrors()
        Dim oSBuilder As StringBuilder = New StringBuilder
        For Each oNetworkError As cNetworkError In m_loNetworkErrors
            oSBuilder.AppendLine(oNetworkError.ToString)
        Next
        ' Joins the buffered errors one per line and shows them in a text window whose title
        ' carries this job's index.
        MideVia_TextDisplay(oSBuilder.ToString, frmMain.Text & " - NetworkErrors assigned to FJ[" & Index & "]", -30, -80, 1200, 400)
    End Sub

    Public ReadOnly Property DataConnectionCount As Integer
        Get
            Return m_loDataConnections.Count
        End Get
    End Property

    Private Sub DataConnectionEstablishedHandler(ByVal oDataConnection As cDataConnection)
        frmMain.ForwardJobTable.AnnounceConnection(m_oRow)
    End Sub

    Private Sub AnnounceNetworkErrorHandler(ByVal oDataConnection As cDataConnection, ByVal oNetworkError As cNetworkError)

        ' Traced: at 100 entries nothing is removed and the list grows to 101; from then on each
        ' new error first drops the oldest, so at most 101 are kept.
        If m_loNetworkErrors.Count > cnstSizeErrorBuffer Then m_loNetworkErrors.RemoveAt(0)
        m_loNetworkErrors.Add(oNetworkError)
        frmMain.ForwardJobTable.AnnounceErrors(m_oRow)

    End Sub

    Private Sub SelectForwardJobHandler()
        frmMain.ForwardJobTable.SelectRow(m_oRow)
        SelectClient()
    End Sub

    ''' <summary>
    ''' Detaches the established and disposed handlers and drops the connection from the list, which
    ''' lowers DataConnectionCount.
    ''' </summary>
    Private Sub DataConnectionDisposedHandler(ByVal oDataConnection As cDataConnection, ByVal oRow As DataGridViewRow)

        RemoveHandler oDataConnection.evDataConnectionEstablished, AddressOf DataConnectionEstablishedHandler
        RemoveHandler oDataConnection.evDisposed, AddressOf DataConnectionDisposedHandler
        m_loDataConnections.Remove(oDataConnection)

    End Sub

    ''' <summary>
    ''' Setting bOk to False rejects the incoming request.
    ''' </summary>
    Private Sub m_oTcpRcpListen_evCheckIpAddress(sender As ctlTcpRcp, cep As Net.IPEndPoint, ByRef bOk As Boolean) Handles m_oTcpRcpListen.evCheckIpAddress

        Dim oSBuilderError As StringBuilder = New StringBuilder
        ' With no client control or no whitelist the method returns without touching bOk, so this
        ' check does not reject the request.
        If m_oRcpSvrCtrl Is Nothing OrElse
           m_oRcpSvrCtrl.WhiteList Is Nothing Then Exit Sub

        ' An empty whitelist matches nothing and falls through to rejection; IPAddress.Equals also
        ' compares address family, which is why each mismatch records the families.
        For Each oIPAddress In m_oRcpSvrCtrl.WhiteList

            If oIPAddress.Equals(cep.Address) Then

                ' desired IP address is on white list, so we allow it
                Exit Sub

            Else

                ' trace this error for debug analysis
                oSBuilderError.Append("IP address " & cep.Address.ToString & "(" & cep.Address.AddressFamily.ToString & ") is not equal to " & oIPAddress.ToString & "(" & oIPAddress.AddressFamily.ToString & ")" & vbNewLine)

            End If

        Next

        ' reject the request in case of wrong client IP address
        bOk = False
        ' Reached only when no entry matched; the alarm appends every failed comparison collected
        ' in the loop.
        MideVia_Msg(Me, MSGLEVEL.Alarm,
                  InstanceName, "Incoming TCP/IP request from " & cep.ToString & " on " & System.Environment.MachineName & "@" & m_oTcpRcpListen.LocalHost & "(" & m_oTcpRcpListen.LocalIP & "):" & m_oForwardJobParams.ServerPort & " was rejected by whitelist of client " & m_oRcpSvrCtrl.RemoteMachineName & "@" & m_oRcpSvrCtrl.TcpInfo.RemoteDnsName & "(" & m_oRcpSvrCtrl.RemoteLocalIp & "): " & vbNewLine & oSBuilderError.ToString)

    End Sub
End Class
