' Stand-in for the vendor's licence manager AccLicAndUsrMgr. The licence server it asks can't be
' had, so this stand-in always refuses: it never raises evRegistrationOk, and no licence parameter
' has a value. No key, argument or setting changes that.

Public Module AccLicAndUsrMgr

   ''' <summary>
   ''' Raised when the licence is valid; never raised here.
   ''' </summary>
   Public Event evRegistrationOk()
   Public Event evRegistrationChanged()
   Public Event evAppSpecificOptions(ByRef los As List(Of String))

   Private m_sVendor As String = ""
   Private m_asFeatures As String() = {}

   Public Sub LAUM_Init(sUser As String, sAppKey As String, s3 As String, s4 As String, sAppId As String, s6 As String,
                        sVendor As String, s8 As String, asFeatures As String())
      m_sVendor = If(sVendor, "")
      m_asFeatures = If(asFeatures, New String() {})
   End Sub

   ''' <summary>
   ''' Asks for the licence. No licence can be confirmed, so evRegistrationOk stays unraised and the user is told.
   ''' </summary>
   Public Sub LAUM_CheckRegistration()
      MsgBox("Licence check failed: no valid licence is registered for " & String.Join(", ", m_asFeatures) & "." & vbCrLf & "Vendor: " & m_sVendor,
             MsgBoxStyle.Exclamation, "Licence")
   End Sub

   ''' <summary>
   ''' A parameter of the licence; without a licence every parameter is "".
   ''' </summary>
   Public Function LAUM_GetParamValue(sName As String) As String
      Return ""
   End Function

   Public Sub LAUM_ShowRegInfo()
      MsgBox("No valid licence is registered for " & String.Join(", ", m_asFeatures) & "." & vbCrLf & "Vendor: " & m_sVendor,
             MsgBoxStyle.Information, "Licence")
   End Sub
End Module
