Option Strict Off
Option Explicit On

Imports MellaVik

''' <summary>
''' A network error: where it happened and what it was. A handler marks it with ThisErrorWasHandledBy, else the
''' library logs it. RcpParams and New(cStringList) carry it over a protocol line.
''' </summary>
Public Class cNetworkError

  Private Const cnstKeyCaller As String = "networkerrorcaller"
  Private Const cnstKeyDescription As String = "networkerror"

  Public Property Caller As String = ""
  Public Property ErrorDescription As String = ""
  Private m_oHandler As Object = Nothing

  Friend Sub New(sCaller As String, sErrorDescription As String)
    Caller = sCaller
    ErrorDescription = sErrorDescription
  End Sub

  ''' <summary>
  ''' The error as RcpParams wrote it into a protocol line.
  ''' </summary>
  Public Sub New(oParams As cStringList)
    Caller = MideVia_DeEscaping(oParams.GetValue(cnstKeyCaller, ""))
    ErrorDescription = MideVia_DeEscaping(oParams.GetValue(cnstKeyDescription, ""))
  End Sub

  Public Sub ThisErrorWasHandledBy(oHandler As Object)
    m_oHandler = oHandler
  End Sub

  Friend ReadOnly Property IsHandled As Boolean
    Get
      Return m_oHandler IsNot Nothing
    End Get
  End Property

  ''' <summary>
  ''' "key=value" pairs joined by sSep, the values escaped.
  ''' </summary>
  Public Function RcpParams(sSep As String) As String
    Return cnstKeyCaller & "=" & MideVia_Escaping(Caller) & sSep & cnstKeyDescription & "=" & MideVia_Escaping(ErrorDescription)
  End Function

  Public Overrides Function ToString() As String
    Return Caller & ": " & ErrorDescription
  End Function

End Class
