Imports MellaVik.MellaVik
Imports TelveRen

Public Class cSrcNet
    Inherits cRcpBase
#Region "DeveloperNotes"
    '---------------------------------------------------------------------------------------------------------------
    '- cSrcNet.vb - Visual Basic Class Module
    '---------------------------------------------------------------------------------------------------------------
    '- the SourceNET connector listens on a defined port
    '- in case of an accepted connect request, this class is used for the provider/emitter side of a data connection
#End Region

#Region "Properties"

    ''' <summary>
    ''' Endpoint name passed to the base constructor; every instance shares it, so instances are
    ''' told apart by InstanceName instead.
    ''' </summary>
    Private Const cnstLocalEndpoint As String = "SourceNetSocket"
    ''' <summary>
    ''' Sequence number taken from sh_iCnt at construction: the first instance gets 1, the second 2,
    ''' and so on. It is used only to build InstanceName.
    ''' </summary>
    Private ReadOnly m_iIdx As Integer
    ''' <summary>
    ''' Position of this instance's entry in the inherited p_losStatus list, so later status changes
    ''' overwrite its own entry and no other.
    ''' </summary>
    Private ReadOnly m_iMyStatusIdx As Integer
    ''' <summary>
    ''' Shared by all instances and only ever incremented, so numbers are not reused after an
    ''' instance is disposed.
    ''' </summary>
    Private Shared sh_iCnt As Integer = 0
    ''' <summary>
    ''' Running totals are kept as Long so counts above 2 GB do not overflow.
    ''' </summary>
    Private m_i64BytesSent As Long
    Private m_i64BytesReceived As Long

#End Region


#Region "constructor"
    ''' <summary>
    ''' Takes the connection a source has made to a forward job's port.
    ''' </summary>
    Public Sub New(oTcp As ctlTcpRcp)
        ' The base is set up with the shared endpoint name and "TCP" before any per-instance state
        ' is assigned.
        MyBase.New(cnstLocalEndpoint, "TCP", True)
        sh_iCnt += 1
        m_iIdx = sh_iCnt
        ' Count is read before the Add, so it is the index of the "Idle" entry added next; with
        ' three entries already present, it is 3.
        m_iMyStatusIdx = p_losStatus.Count
        p_losStatus.Add("Idle")
        ' Example: the second instance, attached to a connection whose index is 5, is named
        ' "SrcNet[2].TCP[5]".
        Me.InstanceName = "SrcNet[" & m_iIdx & "].TCP[" & oTcp.index & "]"
        ' The connection is attached only after the name and status slot exist.
        Me.AttachTcp(oTcp)
    End Sub
#End Region

#Region "Events"


    ''' <summary>
    ''' Re-raised from the DNS handler with the same arguments; because the strings are ByRef,
    ''' changes a subscriber makes flow back to the original raiser.
    ''' </summary>
    Public Event evSrcNetDnsResultRemote(ByVal hostnamestatus As ctlDnsHostName.GETHOSTNAMESTAT, ByRef sIpa As String, ByRef sDnsName As String)
    ''' <summary>
    ''' Raised only for non-empty blocks, after BytesReceived has been increased.
    ''' </summary>
    Public Event evBytesReceived(ByVal data() As Byte)
    ''' <summary>
    ''' Raised from the evDispose handler, after this class's handlers are detached.
    ''' </summary>
    Public Event evDisposed()

    '---------------------------------------------------------------------------------------------------------------
    Private Sub Me_evDispose() Handles Me.evDispose
        '---------------------------------------------------------------------------------------------------------------

        'releas events
        RemoveHandler Me.evDnsResultRemote, AddressOf EventhandlerDnsResultRemote
        ' Detaching these handlers keeps late base events from reaching an instance that is being
        ' disposed.
        RemoveHandler Me.evTcpIncomingBytes, AddressOf EventhandlerTcpIncomingData
        RemoveHandler Me.evNetworkError, AddressOf EventhandlerNetworkError
        RemoveHandler Me.evTcpClosed, AddressOf EventhandlerTcpClosed

        ' Raised last, so listeners hear of the disposal only after no more data or close events
        ' can reach these handlers.
        RaiseEvent evDisposed()

    End Sub
#End Region


#Region "Functions and Subs"
    '---------------------------------------------------------------------------------------------------------------
    Public Overrides Function ToString() As String
        '---------------------------------------------------------------------------------------------------------------
        Return Me.InstanceName
    End Function


    '---------------------------------------------------------------------------------------------------------------
    Public Function Send(ByVal abyData() As Byte) As Boolean
        '---------------------------------------------------------------------------------------------------------------
        If Me.TcpSend(abyData) Then
            ' The counter moves only on a successful send; failed attempts are logged but not
            ' counted.
            m_i64BytesSent += abyData.Length
            Send = True
        Else
            ' Failure is reported as a warning and False is returned; the caller decides what to
            ' do next.
            MideVia_Msg(Me, MsgLevel.warning, Me.InstanceName, "Failed to send " & abyData.Length & " bytes")
            Send = False
        End If

    End Function


    '---------------------------------------------------------------------------------------------------------------
    Public Sub Disconnect()
        '---------------------------------------------------------------------------------------------------------------
        If Me.IsDisposed Then Exit Sub
        ' Together with the disposal check, this makes the call a no-op once the instance is
        ' disposed or the socket is already down.
        If Not Me.IsTcpConnected Then Exit Sub

        Me.TcpDisconnect()

    End Sub


    Public ReadOnly Property RemoteIP As String
        Get
            ' Returns "" rather than Nothing when no connection is attached, so callers can put
            ' the value in log text without a null check.
            If Me.Tcp Is Nothing Then Return ""
            Return Me.Tcp.RemoteIP
        End Get
    End Property

    Public ReadOnly Property RemoteHost As String
        Get
            If Me.Tcp Is Nothing Then Return ""
            Return Me.Tcp.RemoteHost
        End Get
    End Property

    ''' <summary>
    ''' Same empty-string rule written with If(); the result is declared String, so the port is
    ''' returned as text.
    ''' </summary>
    Public ReadOnly Property RemotePort As String
        Get
            Return If(Me.Tcp Is Nothing, "", Me.Tcp.RemotePort)
        End Get
    End Property

    Public ReadOnly Property LocalHost As String
        Get
            If Me.Tcp Is Nothing Then Return ""
            Return Me.Tcp.LocalHost
        End Get
    End Property

    Public ReadOnly Property LocalIP As String
        Get
            If Me.Tcp Is Nothing Then Return ""
            Return Me.Tcp.LocalIP
        End Get
    End Property

    Public ReadOnly Property LocalPort As String
        Get
            Return If(Me.Tcp Is Nothing, "", Me.Tcp.LocalPort)
        End Get
    End Property

    ''' <summary>
    ''' Counts from construction on; it is never reset.
    ''' </summary>
    Public ReadOnly Property BytesSent As Long
        Get
            Return m_i64BytesSent
        End Get
    End Property


    Public ReadOnly Property BytesReceived As Long
        Get
            Return m_i64BytesReceived
        End Get
    End Property


    '---------------------------------------------------------------------------------------------------------------
    Private Sub EventhandlerDnsResultRemote(sender As ctlDnsHostName, hostnamestatus As ctlDnsHostName.GETHOSTNAMESTAT, ByRef sIpa As String, ByRef sDnsName As String) Handles Me.evDnsResultRemote
        '---------------------------------------------------------------------------------------------------------------

        MideVia_Msg(Me, MsgLevel.notice, Me.InstanceName, sender.ToString & ".DnsResultRemote(" & hostnamestatus.ToString & ") = " & sDnsName & " for IP " & sIpa)
        ' Logged first, then forwarded unchanged.
        RaiseEvent evSrcNetDnsResultRemote(hostnamestatus, sIpa, sDnsName)

    End Sub

    '---------------------------------------------------------------------------------------------------------------
    Private Sub EventhandlerTcpIncomingData(ByRef abyData() As Byte, ByRef bThisIsForMe As Boolean) Handles Me.evTcpIncomingBytes
        '---------------------------------------------------------------------------------------------------------------
        '- this event is raised by cTCP for incoming data
        '- for example to redirect the data to the upper protocol module

        If abyData.Length = 0 Then
            ' Empty blocks are logged and dropped, with no counter change and no evBytesReceived.
            MideVia_Msg(Me, MsgLevel.warning, Me.InstanceName, "0 byte packet received from " & Me.TcpInfo.RemoteIpa & " on port " & Me.TcpInfo.LocalPort)
            Exit Sub
        End If

        ' Example: blocks of 100 and 50 bytes give BytesReceived = 150 and raise two events.
        m_i64BytesReceived += abyData.Length
        RaiseEvent evBytesReceived(abyData)

    End Sub

    '---------------------------------------------------------------------------------------------------------------
    Private Sub EventhandlerNetworkError(ByVal Sender As Object, ByVal oNetworkError As cNetworkError) Handles Me.evNetworkError
        '---------------------------------------------------------------------------------------------------------------
        '- this event is raised when a nertwork error occured
        oNetworkError.ThisErrorWasHandledBy(Me)
        ' The error is first marked as handled by this instance, then reported through
        ' ErrorHandler.
        ErrorHandler(oNetworkError.Caller, oNetworkError.ErrorDescription)

    End Sub

    '---------------------------------------------------------------------------------------------------------------
    Private Sub EventhandlerTcpClosed() Handles Me.evTcpClosed
        '---------------------------------------------------------------------------------------------------------------
        p_losStatus(m_iMyStatusIdx) = "closed"

        ' The status entry is already "closed" when the totals are logged. Dispose then ends the
        ' instance, but its slot in p_losStatus stays and keeps "closed".
        MideVia_Msg(Me, MsgLevel.notice, Me.InstanceName, "TCP closed after " & m_i64BytesReceived & " bytes received and " & m_i64BytesSent & " bytes sent in connection to " & Me.RemoteRcpEndpointDescription)
        Me.Dispose()


    End Sub

    '---------------------------------------------------------------------------------------------------------------
    Private Sub ErrorHandler(ByVal sModule As String, ByVal sMsg As String)
        '---------------------------------------------------------------------------------------------------------------

        If Len(sModule) Then sModule &= ": "

        ' A non-empty module name gets ": " appended, so the text reads "Module: message"; an
        ' empty one leaves the message alone. The error is logged to LogMgr at ERR03.
        LogMgr.LogMsg(Me, Me.InstanceName & " with protocol " & p_sRcpName & " receives TcpError: Status=" & Me.GetStatus(-1) & ", Msg=" & sModule & sMsg, LOGLEVEL.ERR03)
        ' The same text is also sent as an error message, labelled with the local endpoint name.
        MideVia_Msg(Me, MsgLevel.error, "Protokoll-Modul " & p_sLocalRcpEndpoint, sModule & sMsg, "", Nothing, "", "RcpErrREMOTE_TCP_RCP")

    End Sub

#End Region


End Class
