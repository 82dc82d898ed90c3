Imports System.IO

Imports TelveRen
Imports AccFileMgr
Imports AccLicAndUsrMgr
Imports MellaVik
Imports System.Runtime

Module ParameterGlobal 

  Public Const cnstCtrlProtocolName As String = "REMOTE_TCP_RCP"
  Public Const cnstDataProtocolName As String = "REMOTE_TCP_DATA"

  Public Const cnstDataTransmitterServer As String = "TcpDataTransmitterServer"
  Public Const cnstDataTransmitterClient As String = "TcpDataTransmitterClient"

  Public Const cnstRcpKey As String = "<RCP_KEY>"
  Public Const MINVER_RCP As String = "0.0.0.1"
  Public Const cnstRcpPwd As String = "<RCP_PASSWORD>"

  Public Const cnstConnectOk As String = "connect OK, target="
  Public Const subdirLog As String = "log\"

  ' REMOTE_TCP_RCP tokens:
  Public Const tokenRcpCtlCmdWhitelist As String = "whitelist"
  Public Const tokenRcpCtlRspWhitelistOk As String = "whitelist OK"
  Public Const tokenRcpCtlRspWhitelistEmpty As String = "whitelist empty"
  Public Const tokenRcpCtlRspWhitelistFailed As String = "whitelist failed"
  Public Const tokenRcpCtlParamWhitelist As String = "whitelist"
  Public Const tokenRcpCtlCmdForwardJob As String = "forwardjob"

  Public Const tokenRcpCtlCmdIncomingTcpConnection As String = "incoming tcp connection"
  Public Const tokenRcpCtlCmdNewNetInfos As String = "newnetinfos"
  Public Const tokenRcpCtlCmdNetworkError As String = "networkerror"

  Public Const tokenRcpCtlParamSourceIpa As String = "sourceipa"
  Public Const tokenRcpCtlParamSourceDns As String = "sourcedns"
  Public Const tokenRcpCtlParamLayer4Protocol As String = "layer4protocol"
  Public Const tokenRcpCtlParamDataLinkID As String = "datalinkid"
  Public Const tokenRcpCtlParamDeviceType As String = "devtype"

  ' REMOTE_TCP_DATA tokens:
  Public Const tokenRcpCtlParamInstanceUuid As String = "InstanceUuid"
  Public Const tokenRcpCtlParamInstanceName As String = "InstanceName"

End Module


Public Class cRcpSvrData
  Inherits cRcpBase

  Public Shadows Event evDataBytesReceived (oRCP As cRcpSvrData, abyDataBytesReceived As Byte())
  Private Sub cRcpSvrData_evDispose() Handles Me.evDispose
    RaiseEvent evDisposed (me)
  End Sub
  Public Shadows Event evError (sMsg As String)
  Public Shadows Event evDisposed (oRCP As cRcpSvrData)
  Public Function Send (abyData As Byte()) As Object
    If TcpSend(abyData) Then Return True
    MideVia_Msg ( _
      me, _
      MSGLEVEL.evWarning, _
      InstanceName, _
      "Failed to send " & abyData.Length & " bytes to client " & RemoteRcpEndpointDescription)
    Return false
  End Function
  Public Sub Disconnect()
    If IsDisposed Then Exit Sub
    If False = IsTcpConnected Then Exit Sub
    TcpDisconnect
  End Sub

  Public ReadOnly Property TcpStatusSymbol As String
    Get
      ' Returns:
      ' "|" if there is no tcp connection,
      ' "" if tcp is not encrypted,
      ' "§" if tcp is encrypted
      If Tcp Is Nothing Then 
        Return "|"
      ElseIf Tcp.IsEncrypted = False Then
        Return ""
      End If
      Return "§"
    End Get
  End Property 
  Public ReadOnly Property LocalHost As String
    Get
      If Tcp Is Nothing Then Return ""
      Return Tcp.LocalHost
    End Get
  End Property
  Public ReadOnly Property LocalIP As String
    Get
      If Tcp Is Nothing Then Return ""
      Return Tcp.LocalIP
    End Get
  End Property
  Public ReadOnly Property LocalPort As Integer
    Get
      If Tcp Is Nothing then Return 0
      Return Tcp.LocalPort
    End Get
  End Property
  Public ReadOnly Property RemotePort As Integer
    Get
      If Tcp Is Nothing then Return 0
      Return Tcp.RemotePort
    End Get
  End Property
  Public ReadOnly Property RemoteIpa As String
    Get
      If Tcp Is Nothing Then Return ""
      Return Tcp.RemoteIP
    End Get
  End Property

  Private Shared sh_iCnt As Integer = 0
  Private Shadows m_iIdx As Integer
  Private Sub cRcpSvrData_evTcpIncomingBytes(ByRef abyData() As Byte, ByRef bThisIsForMe As Boolean) Handles Me.evTcpIncomingBytes
    If abyData.Length = 0 Then
      MideVia_Msg(me, MsgLevel.evError, InstanceName, "0 byte packet received from " & TcpInfo.RemoteIpa & " on port " & TcpInfo.LocalPort)
      Exit Sub
    End If

    Static s_blData As Boolean = False
    If s_blData Then
      RaiseEvent evDataBytesReceived(me, abyData)
    Else
      InstanceName = "RcpSvrData[" & m_iIdx & "].TCP[" & Tcp.index & "] " & RemoteRcpEndpointDescription
      ' Assume that first Data is the command "connect" (only then we know that this is a data connection)
      Static s_sData As String = ""
      s_sData = s_sData & System.Text.Encoding.Default.GetString(abyData)
      Dim iInStrConnect As Integer = InStr(1, s_sData, "connect ", CompareMethod.Binary)
      If iInStrConnect > 0 Then
        ' There is a connect command; let's see whether we have data
        Dim iInStrCR As Integer = InStr(iInStrConnect, s_sData, vbCr, CompareMethod.Binary)
        If iInStrCR > 0 Then
          ' transmitter server:
          Dim sCommandString As String = Mid(s_sData, iInStrConnect, iInStrCR - iInStrConnect)
          Dim sConnectclientTx As String = "connect " & cnstDataTransmitterClient & "["
          If sCommandString.StartsWith(sConnectclientTx) Then
            sCommandString = sCommandString.Substring(sConnectclientTx.Length)
            Dim iInStrBracket As Integer = InStr(sCommandString, "]", CompareMethod.Binary)
            If iInStrBracket Then
              Dim sDataLinkIdOfClient As String = sCommandString.Substring(0, iInStrBracket-1)
              sCommandString = sCommandString.Substring(iInStrBracket)
              ' now we have: " to REMOTE_TCP_DATA ..."
              Const sDataOk As String = " to " & cnstDataProtocolName
              If sCommandString.StartsWith(sDataOk) Then
                Dim sDataPartForRcpLetter As String = Trim(sCommandString.Substring(" to ".Length + cnstDataProtocolName.Length))
                If Len(sDataPartForRcpLetter) Then
                  Dim sValue As String = New cStringList(sDataPartForRcpLetter, " ", "=").GetValue("acryt", "")
                  If Len(sValue) Then
                    Dim byKey() As Byte = Convert.FromBase64String(sValue)
                    Dim enc As New cSEC("<SEC_KEY>")
                    Dim byToken() As Byte = byKey.ToArray
                    If enc.Encode(byToken) Then
                      Tcp.ActivateAes(byToken)
                    End If                  
                  End If
                End If
                ' So we have our connection:
                ' Check whether this tcp connection should be encrypted.
                If frmConfig.chbAllowOnlyEncryptedConnections.Checked Then
                  If Tcp.IsEncrypted = False Then
                    ' Incoming data connection is not encrypted
                    ErrorHandler("Check incoming data connection", "Incoming data connection is not encrypted --> rejected")
                    Exit Sub
                  End If
                End If
                If frmMain.DataConnectionTable.CheckIncomingDataConnection(me, MideVia_String2Int64(sDataLinkIdOfClient)) Then
                  bThisIsForMe = True
                  s_blData = True
                  MideVia_Msg(me, MsgLevel.evInfo, InstanceName, "TCP data connection accepted from " & RemoteRcpEndpointDescription)
                End If
              End If
            End If
          End If
        End If
      End If
    End If

  End Sub

  Private Sub cRcpSvrData_evTcpSent(iCnt As Integer) Handles Me.evTcpSent
    TcpDisableLogging
  End Sub
  Private Sub cRcpSvrData_evNetworkError(Sender As Object, oNetworkError As cNetworkError) Handles Me.evNetworkError
    oNetworkError.ThisErrorWasHandledBy(me)
    ErrorHandler(oNetworkError.Caller, oNetworkError.ErrorDescription)
  End Sub

  Private Sub cRcpSvrData_evTcpClosed() Handles Me.evTcpClosed
    p_losStatus(m_iMyStatusIdx) = "closed"
    MideVia_Msg(me, MsgLevel.evInfo, InstanceName, "TCP closed in connection to " & RemoteRcpEndpointDescription)

    'Normally, shall the local output stream will be disposed If tcp connection stream gets disposed.
    'This happens after connections closed On correspondig ctlTcp is disposed.
    Dispose
  End Sub

  Private Sub ErrorHandler(sModule As String, sMsg As String)
    If Len(sModule) Then sModule = sModule & ": "
    ' log error
    LogMgr.LogMsg(Me, InstanceName & " with protocol " & p_sRcpName & " connected to " & RemoteRcpEndpointDescription & " receives TcpError: Status=" & GetStatus(-1) & ", Msg=" & sModule & sMsg)
    MideVia_Msg ( _
      me, _
      MSGLEVEL.evError, _
      InstanceName, _
      sModule & sMsg, _
      "", _
      Nothing, _
      "", _
      "RcpErrREMOTE_TCP_RCP")
    RaiseEvent evError(sModule & sMsg)
  End Sub  

End Class


Public Class cSrcNet
  Inherits cRcpBase

  Private Shadows Sub Me_evDispose() Handles Me.evDispose
    RemoveHandler evDnsResultRemote, AddressOf EventhandlerDnsResultRemote
    RemoveHandler evTcpIncomingBytes, AddressOf EventhandlerTcpIncomingData
    RemoveHandler evNetworkError, AddressOf EventhandlerNetworkError
    RemoveHandler evTcpClosed, AddressOf EventhandlerTcpClosed
    RaiseEvent evDisposed
  End Sub

  Public Shadows Event evSrcNetDnsResultRemote (hostnamestatus As ctlDnsHostName.GETHOSTNAMESTAT, ByRef sIpa As String, ByRef sDnsName As String)
  Public Shadows Event evBytesReceived (abyBytes As Byte())
  Public Shadows Event evDisposed
  Private Shared sh_iCnt As Integer = 0

  Public Overrides Function ToString As String
    Return InstanceName
  End Function

  Public Function Send (abyData As Byte()) As Boolean
    If TcpSend(abyData) Then
      m_i64BytesSent += abyData.Length
      Return True
    End If
    MideVia_Msg(me, MsgLevel.evWarning, InstanceName, "Failed to send " & abyData.Length & " bytes")
    Return false
  End Function
  Public Sub Disconnect()
    If IsDisposed Then Exit Sub
    If False = IsTcpConnected Then Exit Sub
    TcpDisconnect
  End Sub

  Public ReadOnly Property RemoteIP As String
    Get
      If Tcp Is Nothing Then Return ""
      Return Tcp.RemoteIP
    End Get
  End Property
  Public ReadOnly Property RemoteHost() As String
    Get
      If Tcp Is Nothing Then Return ""
      Return Tcp.RemoteHost
    End Get
  End Property
  Public ReadOnly Property RemotePort() As String
    Get
      Return If(Tcp Is Nothing, "", Tcp.RemotePort)
    End Get
  End Property
  Public ReadOnly Property LocalHost As String
    Get
      If Tcp Is Nothing Then Return ""
      Return Tcp.LocalHost
    End Get
  End Property
  Public ReadOnly Property LocalIP As String
    Get
      If Tcp Is Nothing Then Return ""
      Return Tcp.LocalIP
    End Get
  End Property
  Public ReadOnly Property LocalPort() As String
    Get
      Return If(Tcp Is Nothing, "", Tcp.LocalPort)
    End Get
  End Property
  Private m_i64BytesSent As Int64
  Public ReadOnly Property BytesSent As Int64
    Get
      Return m_i64BytesSent
    End Get
  End Property
  Private m_i64BytesReceived As Int64
  Public ReadOnly Property BytesReceived As Int64
    Get
      Return m_i64BytesReceived
    End Get
  End Property

  Private Sub EventhandlerDnsResultRemote(sender As ctlDnsHostName, hostnamestatus As ctlDnsHostName.GETHOSTNAMESTAT, ByRef sIpa As String, ByRef sDnsName As String) Handles Me.evDnsResultRemote
    MideVia_Msg(me, MsgLevel.evInfo, InstanceName, sender.ToString & ".DnsResultRemote(" & hostnamestatus.ToString & ") = " & sDnsName & " for IP " & sIpa)
    RaiseEvent evSrcNetDnsResultRemote(hostnamestatus, sIpa, sDnsName)
  End Sub

  Private Sub EventhandlerTcpIncomingData(ByRef abyData() As Byte, ByRef bThisIsForMe As Boolean) Handles Me.evTcpIncomingBytes
    If abyData.Length = 0 Then
      MideVia_Msg(me, MsgLevel.evWarning, InstanceName, "0 byte packet received from " & TcpInfo.RemoteIpa & " on port " & TcpInfo.LocalPort)
      Exit Sub
    End If
    m_i64BytesReceived += abyData.Length
    RaiseEvent evBytesReceived(abyData)
  End Sub

  Private Sub EventhandlerNetworkError(Sender As Object, oNetworkError As cNetworkError) Handles Me.evNetworkError
    oNetworkError.ThisErrorWasHandledBy(me)
    ErrorHandler(oNetworkError.Caller, oNetworkError.ErrorDescription)
  End Sub

  Private Sub EventhandlerTcpClosed() Handles Me.evTcpClosed
    p_losStatus(m_iMyStatusIdx) = "closed"
    MideVia_Msg(me, MsgLevel.evInfo, InstanceName, "TCP closed after " & m_i64BytesReceived & " bytes received and " & m_i64BytesSent & " bytes sent in connection to " & RemoteRcpEndpointDescription)

    Dispose
  End Sub

  Private Sub ErrorHandler(sModule As String, sMsg As String)
    If Len(sModule) Then sModule = sModule & ": "
    LogMgr.LogMsg(Me, InstanceName & " with protocol " & p_sRcpName & " receives TcpError: Status=" & GetStatus(-1) & ", Msg=" & sModule & sMsg)
    MideVia_Msg ( _
      me, _
      MSGLEVEL.evError, _
      "Protokoll-Modul " & p_sLocalRcpEndpoint, _
      sModule & sMsg, _
      "", _
      Nothing, _
      "", _
      "RcpErrREMOTE_TCP_RCP")
  End Sub
End Class
