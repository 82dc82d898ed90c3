' Stand-in for the vendor's MellaVik library: of the log control the programs use only the log
' level enum, which is handed to LogMgr.LogMsg as its level.
Public Class ctlLog
   Public Enum LOGLEVEL
      LOGlevInfo = 1
   End Enum
End Class
