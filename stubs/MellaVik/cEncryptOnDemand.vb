' Stand-in for the vendor's MellaVik application framework: the encryption methods a file can be kept in.

Public Class cEncryptOnDemand
   Public Enum eEncryptionMethod As Integer
      AES128EAX = 0
      AESGCM = 1
   End Enum
End Class
