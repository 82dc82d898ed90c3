''' <summary>
''' The client's configuration page, the default instance that the client's classes and forms address.
''' </summary>
Public Class frmConfig
    Inherits frmConfigClientBase
End Class
