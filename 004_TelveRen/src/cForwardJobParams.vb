Imports MellaVik

''' <summary>
''' Parameters of a forward job as server and client exchange them on REMOTE_TCP_RCP: the port the server listens on
''' and the target the client connects to. RcpParams writes the key=value pairs that New(oStringList) reads back.
''' </summary>
Public Class cForwardJobParams

   Private Const tokenServerPort As String = "serverport"
   Private Const tokenDstIpa As String = "destip"
   Private Const tokenDstPort As String = "destport"
   Private Const tokenLayer4Protocol As String = "layer4protocol"

   Public Property ServerPort As Integer
   Public Property DstIpa As String
   Public Property DstPort As Integer
   Public Property Layer4Protocol As String

   ''' <summary>
   ''' Reads the job from the key=value pairs of a received line; a missing port is 0.
   ''' </summary>
   Public Sub New(oStringList As cStringList)
      ServerPort = MideVia_String2Int32(oStringList.GetValue(tokenServerPort, ""))
      DstIpa = oStringList.GetValue(tokenDstIpa, "")
      DstPort = MideVia_String2Int32(oStringList.GetValue(tokenDstPort, ""))
      Layer4Protocol = oStringList.GetValue(tokenLayer4Protocol, "")
   End Sub

   Public Function RcpParams(sSep As String) As String
      Return tokenServerPort & "=" & ServerPort & sSep &
             tokenDstIpa & "=" & DstIpa & sSep &
             tokenDstPort & "=" & DstPort & sSep &
             tokenLayer4Protocol & "=" & Layer4Protocol
   End Function

   Public Function IsEqual(oOther As cForwardJobParams) As Boolean
      Return oOther IsNot Nothing AndAlso ServerPort = oOther.ServerPort AndAlso DstIpa = oOther.DstIpa AndAlso
             DstPort = oOther.DstPort AndAlso Layer4Protocol = oOther.Layer4Protocol
   End Function

   ''' <summary>
   ''' e.g. "8080 --> 10.0.0.5:80 (TCP)".
   ''' </summary>
   Public Overrides Function ToString() As String
      Return ServerPort & " --> " & DstIpa & ":" & DstPort & " (" & Layer4Protocol & ")"
   End Function

End Class
