Option Strict Off
Option Explicit On

Imports System.Net

''' <summary>
''' Finds the DNS name of an IP address in the background. The result comes once, on the UI thread of the creator,
''' through evGetHostName; then the object disposes itself.
''' </summary>
Public Class ctlDnsHostName : Inherits MellaVik.cMideViaClass

  ''' <summary>
  ''' How the name was found. The first three come from here: RESOLVEDANDFINISHED when the name was known already,
  ''' RESOLVEDBYREVERSELOOKUPANDFINISHED from the reverse lookup, PARSEDANDFINISHED when only the IP address is known
  ''' (the name is then ""). The others tell where a protocol layer took the names from that the remote end sent.
  ''' </summary>
  Public Enum GETHOSTNAMESTAT As Integer
    PARSEDANDFINISHED = 1
    RESOLVEDANDFINISHED = 2
    RESOLVEDBYREVERSELOOKUPANDFINISHED = 3
    NewInfoFromServer = 4
    UsingRemoteServersIPA = 5
    UsingOnlyRemoteIpaFromServer = 6
    UsingOurOwnInfos = 7
  End Enum

  Public Event evGetHostName(sender As ctlDnsHostName, hostnamestatus As GETHOSTNAMESTAT, ByRef sIpa As String, ByRef sDnsName As String)

  Private ReadOnly m_sIpa As String

  Public Sub New(sIpa As String)
    MyBase.New()
    m_sIpa = sIpa
    InstanceName = "DnsHostName(" & sIpa & ")"
  End Sub

  ''' <summary>
  ''' Looks the name up, unless sKnownDnsName already gives it.
  ''' </summary>
  Public Sub GetHostName(Optional sKnownDnsName As String = "")
    If Len(sKnownDnsName) Then
      PostToUiThread(Sub() Report(GETHOSTNAMESTAT.RESOLVEDANDFINISHED, sKnownDnsName))
      Exit Sub
    End If
    Try
      Dns.BeginGetHostEntry(m_sIpa, Sub(ar)
                                      Dim sDnsName As String = ""
                                      Try
                                        sDnsName = Dns.EndGetHostEntry(ar).HostName
                                      Catch ex As Exception
                                      End Try
                                      If sDnsName = m_sIpa Then sDnsName = ""
                                      PostToUiThread(Sub() Report(If(Len(sDnsName), GETHOSTNAMESTAT.RESOLVEDBYREVERSELOOKUPANDFINISHED, GETHOSTNAMESTAT.PARSEDANDFINISHED), sDnsName))
                                    End Sub, Nothing)
    Catch ex As Exception
      PostToUiThread(Sub() Report(GETHOSTNAMESTAT.PARSEDANDFINISHED, ""))
    End Try
  End Sub

  Private Sub Report(eStat As GETHOSTNAMESTAT, sDnsName As String)
    If IsDisposed Then Exit Sub
    Dim sIpa As String = m_sIpa
    RaiseEvent evGetHostName(Me, eStat, sIpa, sDnsName)
    Dispose()
  End Sub

End Class
