Imports MellaVik
Imports TelveRen

''' <summary>
''' A client of the control protocol for the tests, on cRcpClntNplBase as the relay client's control class is: it logs
''' in and keeps every line it receives after that.
''' </summary>
Friend Class cTestRcpClient : Inherits cRcpClntNplBase
   Public bLoginOk As Boolean = False
   Public sServerLine As String = Nothing
   Public ReadOnly loLines As New List(Of String)
   Public sError As String = Nothing
   Public eReason As DISCONNECTREASON = CType(-1, DISCONNECTREASON)

   Public Sub New(sKey As String)
      MyBase.New("TestClnt", "REMOTE_TCP_RCP", "clienthost", sKey, "0.0.0.1")
      AddHandler evRcpRemoteVersion, Sub(ByRef sVersion As String, ByRef sLine As String) sServerLine = sLine
      AddHandler evRcpLoginOk, Sub() bLoginOk = True
      AddHandler evRcpLineReceived, Sub(ByRef sLine As String, ByRef sRsp As String, ByRef sId As String, ByRef bProcessed As Boolean)
                                       loLines.Add(sLine)
                                       bProcessed = True
                                    End Sub
      AddHandler evRcpError, Sub(ByRef sModule As String, ByRef sMsg As String) sError = sMsg
      AddHandler evRcpDisconnectX, Sub(e As DISCONNECTREASON, ByRef sReason As String) eReason = e
   End Sub

   Public Function Connect(iPort As Integer, sPwd As String, bEncrypt As Boolean, ParamArray asLoginParams() As String) As cTestRcpClient
      Assert.True(RcpConnect("127.0.0.1", "", CStr(iPort), sPwd, asLoginParams.ToList, 10, bEncrypt))
      Return Me
   End Function

   ''' <summary>
   ''' Waits for the next line named sRsp, takes it from the list and returns its key=value pairs.
   ''' </summary>
   Public Function WaitForLine(sRsp As String, Optional iTimeoutMs As Integer = 5000) As cStringList
      Dim sLine As String = Nothing
      Assert.True(UiPump.WaitFor(Function()
                                    sLine = loLines.FirstOrDefault(Function(s) s.StartsWith(sRsp & vbTab))
                                    Return sLine IsNot Nothing
                                 End Function, iTimeoutMs), "no line '" & sRsp & "' in " & String.Join(" | ", loLines))
      loLines.Remove(sLine)
      Return New cStringList(sLine, vbTab)
   End Function
End Class

''' <summary>
''' The relay client's data link for the tests: asks the server for the data link of an announced connection (with an
''' AES key when bEncrypt) and keeps the bytes the server relays.
''' </summary>
Friend Class cTestDataClient : Inherits cRcpBase
   Public ReadOnly lbyReceived As New List(Of Byte)
   Public bClosed As Boolean = False
   Private ReadOnly m_sConnectLine As String
   Private m_abyKey() As Byte = Nothing

   Public Sub New(iPort As Integer, i64DataLinkId As Long, bEncrypt As Boolean)
      MyBase.New("TestDataClnt", "REMOTE_TCP_DATA", False)
      m_sConnectLine = "connect TcpDataTransmitterClient[" & i64DataLinkId & "] to REMOTE_TCP_DATA"
      If bEncrypt Then
         ReDim m_abyKey(32)
         Security.Cryptography.RandomNumberGenerator.Create().GetBytes(m_abyKey)
         m_sConnectLine &= " acryt=" & Convert.ToBase64String(m_abyKey)
      End If
      AddHandler evTcpConnected, Sub()
                                    TcpSend(m_sConnectLine & vbCrLf)
                                    If m_abyKey IsNot Nothing Then
                                       Using oSec As New cSEC("<SEC_KEY_PLACEHOLDER>")
                                          oSec.Encode(m_abyKey)
                                       End Using
                                       Tcp.ActivateAes(m_abyKey)
                                    End If
                                 End Sub
      AddHandler evTcpIncomingBytes, Sub(ByRef aby() As Byte, ByRef bThisIsForMe As Boolean) lbyReceived.AddRange(aby)
      AddHandler evTcpClosed, Sub() bClosed = True
      Assert.True(TcpConnect("127.0.0.1", CStr(iPort)))
   End Sub

   Public ReadOnly Property ReceivedText As String
      Get
         Return System.Text.Encoding.Default.GetString(lbyReceived.ToArray)
      End Get
   End Property
End Class
