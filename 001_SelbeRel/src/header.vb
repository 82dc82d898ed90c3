Imports System.IO

Imports TelveRen
Imports AccFileMgr
Imports AccLicAndUsrMgr
Imports MellaVik
Imports System.Runtime

''' <summary>
''' Members of a VB Module are shared and can be used across the project without qualifying them, so
''' renaming or changing a constant here changes it for every place that refers to it.
''' </summary>
Module ParameterGlobal 

  ''' <summary>
  ''' The control and data protocol names differ only in the part after the shared "REMOTE_TCP_"
  ''' prefix.
  ''' </summary>
  Public Const cnstCtrlProtocolName As String = "REMOTE_TCP_RCP"
  Public Const cnstDataProtocolName As String = "REMOTE_TCP_DATA"

  Public Const cnstDataTransmitterServer As String = "TcpDataTransmitterServer"
  Public Const cnstDataTransmitterClient As String = "TcpDataTransmitterClient"

  Public Const cnstRcpKey As String = "<RCP_KEY>"
  Public Const MINVER_RCP As String = "0.0.0.1"
  Public Const cnstRcpPwd As String = "<RCP_PASSWORD>"

  Public Const cnstConnectOk As String = "connect OK, target="
  ''' <summary>
  ''' The value ends with a backslash separator, so a file name concatenated onto it lands inside
  ''' that folder.
  ''' </summary>
  Public Const subdirLog As String = "log\"

  ' REMOTE_TCP_RCP tokens:
  Public Const tokenRcpCtlCmdWhitelist As String = "whitelist"
  Public Const tokenRcpCtlRspWhitelistOk As String = "whitelist OK"
  Public Const tokenRcpCtlRspWhitelistEmpty As String = "whitelist empty"
  Public Const tokenRcpCtlRspWhitelistFailed As String = "whitelist failed"
  ''' <summary>
  ''' The text is identical to the whitelist command token, so the parameter and the command cannot
  ''' be told apart by text alone.
  ''' </summary>
  Public Const tokenRcpCtlParamWhitelist As String = "whitelist"
  Public Const tokenRcpCtlCmdForwardJob As String = "forwardjob"

  ''' <summary>
  ''' Unlike the other tokens, this one contains spaces.
  ''' </summary>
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
  ''' <summary>
  ''' These two names are mixed case, unlike the lower-case tokens above, so a case-sensitive
  ''' comparison must match that case exactly.
  ''' </summary>
  Public Const tokenRcpCtlParamInstanceName As String = "InstanceName"

End Module
