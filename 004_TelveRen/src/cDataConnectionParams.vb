Imports MellaVik

''' <summary>
''' Parameters of one relayed connection as server and client exchange them on REMOTE_TCP_RCP ("incoming tcp
''' connection", "newnetinfos", "networkerror"): the data link id, the source that called the server, the server,
''' the client's connection to the target, and the forward job. RcpParams writes what New(oStringList) reads back.
''' </summary>
Public Class cDataConnectionParams

   Private Const tokenDataLinkId As String = "datalinkid"
   Private Const tokenSourceIpa As String = "sourceipa"
   Private Const tokenSourceDns As String = "sourcedns"
   Private Const tokenServerName As String = "servername"
   Private Const tokenServerIpa As String = "serveripa"
   Private Const tokenTargetIpa As String = "targetipa"
   Private Const tokenTargetDns As String = "targetdns"
   Private Const tokenTargetPort As String = "targetport"
   Private Const tokenClientIpa2Target As String = "clientipa2target"
   Private Const tokenClientDns2Target As String = "clientdns2target"
   Private Const tokenClientPort2Target As String = "clientport2target"
   Private Const tokenTargetConnected As String = "targetconnected"

   Public Property DataLinkId As Long
   Public Property SourceIpa As String
   Public Property SourceDns As String
   Public Property ServerName As String
   Public Property ServerIpa As String
   Public Property TargetIpa As String
   Public Property TargetDns As String
   Public Property TargetPort As String
   Public Property ClientIpa2Target As String
   Public Property ClientDns2Target As String
   Public Property ClientPort2Target As String
   Public Property TargetConnected As Boolean
   Public Property ForwardJobParams As cForwardJobParams

   ''' <summary>
   ''' Reads the connection from the key=value pairs of a received line; what is missing is "" (0, False).
   ''' </summary>
   Public Sub New(oStringList As cStringList)
      DataLinkId = MideVia_String2Int64(oStringList.GetValue(tokenDataLinkId, ""))
      SourceIpa = oStringList.GetValue(tokenSourceIpa, "")
      SourceDns = oStringList.GetValue(tokenSourceDns, "")
      ServerName = oStringList.GetValue(tokenServerName, "")
      ServerIpa = oStringList.GetValue(tokenServerIpa, "")
      TargetIpa = oStringList.GetValue(tokenTargetIpa, "")
      TargetDns = oStringList.GetValue(tokenTargetDns, "")
      TargetPort = oStringList.GetValue(tokenTargetPort, "")
      ClientIpa2Target = oStringList.GetValue(tokenClientIpa2Target, "")
      ClientDns2Target = oStringList.GetValue(tokenClientDns2Target, "")
      ClientPort2Target = oStringList.GetValue(tokenClientPort2Target, "")
      TargetConnected = MideVia_String2Boolean(oStringList.GetValue(tokenTargetConnected, ""))
      ForwardJobParams = New cForwardJobParams(oStringList)
   End Sub

   Public Function RcpParams(sSep As String) As String
      Return tokenDataLinkId & "=" & DataLinkId & sSep &
             tokenSourceIpa & "=" & SourceIpa & sSep &
             tokenSourceDns & "=" & SourceDns & sSep &
             tokenServerName & "=" & ServerName & sSep &
             tokenServerIpa & "=" & ServerIpa & sSep &
             tokenTargetIpa & "=" & TargetIpa & sSep &
             tokenTargetDns & "=" & TargetDns & sSep &
             tokenTargetPort & "=" & TargetPort & sSep &
             tokenClientIpa2Target & "=" & ClientIpa2Target & sSep &
             tokenClientDns2Target & "=" & ClientDns2Target & sSep &
             tokenClientPort2Target & "=" & ClientPort2Target & sSep &
             tokenTargetConnected & "=" & TargetConnected.ToString & sSep &
             ForwardJobParams.RcpParams(sSep)
   End Function

End Class
