' Stand-in for the vendor's AccFileMgr library: a file whose content is held in memory, read again
' when another program changes it, and written when it is set. With a key the file is kept
' encrypted on disk.
Imports System.IO
Imports System.Security.Cryptography
Imports Org.BouncyCastle.Crypto.Engines
Imports Org.BouncyCastle.Crypto.Modes
Imports Org.BouncyCastle.Crypto.Parameters
Imports eEncryptionMethod = MellaVik.cEncryptOnDemand.eEncryptionMethod

''' <summary>
''' A watched file. evContentValid follows once the content has been read, after the constructor has returned;
''' evFileChanged follows each change that another program makes on disk, none of the object's own writes.
''' A missing file is created with the template's content (or empty).
''' With a key, the file on disk is the nonce followed by the cipher text and its 16-byte tag: AES128EAX takes the key
''' bytes of MideVia_String2ByteArray (16 bytes) and a 16-byte nonce, AESGCM the SHA-256 of the key text (AES-256)
''' and a 12-byte nonce. A file that does not decrypt with the key gives no evContentValid.
''' </summary>
Public Class cActiveFile
   Inherits MellaVik.cMideViaClass

   Public Event evContentValid(sender As cActiveFile)
   Public Event evFileChanged(sender As cActiveFile)

   Private Shared ReadOnly sh_loActiveFiles As New List(Of cActiveFile)

   Private ReadOnly m_sPath As String
   Private ReadOnly m_sTemplatePath As String
   Private ReadOnly m_sKey As String
   Private ReadOnly m_eMethod As eEncryptionMethod
   Private m_abyOnDisk As Byte()
   Private m_abyContent As Byte()
   Private m_oWatcher As FileSystemWatcher

   Protected Sub New(sPath As String, sTemplatePath As String, sKey As String, eMethod As eEncryptionMethod)
      MyBase.New()
      m_sPath = If(sPath, "")
      m_sTemplatePath = If(sTemplatePath, "")
      m_sKey = If(sKey, "")
      m_eMethod = eMethod
      sh_loActiveFiles.Add(Me)
      PostToUiThread(AddressOf ReadFirst)
   End Sub

   Public Overrides Function ToString() As String
      Return m_sPath & If(Len(m_sKey), " [" & m_eMethod.ToString & "]", "") & If(m_abyContent Is Nothing, " (content not valid)", "")
   End Function

   ''' <summary>
   ''' The active files, for the ActiveFileMgr window.
   ''' </summary>
   Friend Shared Function ActiveFiles() As String()
      Return sh_loActiveFiles.Select(Function(o) o.ToString).ToArray
   End Function

   ''' <summary>
   ''' The content; empty while it is not valid. Setting it writes the file, and a failed write goes to the log.
   ''' </summary>
   Protected Property Content As Byte()
      Get
         Return If(m_abyContent, New Byte() {})
      End Get
      Set(value As Byte())
         Try
            WriteFile(value)
         Catch ex As Exception
            MellaVik.LogMgr.LogMsg(Me, "Writing failed: " & ex.Message, 2)
         End Try
      End Set
   End Property

   Private Sub ReadFirst()
      If IsDisposed Then Exit Sub
      Try
         If Not File.Exists(m_sPath) Then
            WriteFile(If(Len(m_sTemplatePath), File.ReadAllBytes(m_sTemplatePath), New Byte() {}))
         End If
         Dim aby As Byte() = File.ReadAllBytes(m_sPath)
         m_abyContent = Decrypt(aby)
         m_abyOnDisk = aby
         m_oWatcher = New FileSystemWatcher(Path.GetDirectoryName(Path.GetFullPath(m_sPath)), Path.GetFileName(m_sPath))
         AddHandler m_oWatcher.Changed, AddressOf FileSystemEvent
         AddHandler m_oWatcher.Created, AddressOf FileSystemEvent
         AddHandler m_oWatcher.Renamed, AddressOf FileSystemEvent
         m_oWatcher.EnableRaisingEvents = True
      Catch ex As Exception
         MellaVik.LogMgr.LogMsg(Me, "Content is not valid: " & ex.Message, 2)
         Exit Sub
      End Try
      RaiseEvent evContentValid(Me)
   End Sub

   Private Sub FileSystemEvent(sender As Object, e As FileSystemEventArgs)
      PostToUiThread(AddressOf ReadChange)
   End Sub

   ''' <summary>
   ''' Reads the file again; bytes equal to those last read or written here are no change.
   ''' </summary>
   Private Sub ReadChange()
      If IsDisposed Then Exit Sub
      Try
         Dim aby As Byte() = File.ReadAllBytes(m_sPath)
         If m_abyOnDisk IsNot Nothing AndAlso aby.SequenceEqual(m_abyOnDisk) Then Exit Sub
         m_abyContent = Decrypt(aby)
         m_abyOnDisk = aby
      Catch ex As Exception
         MellaVik.LogMgr.LogMsg(Me, "Changed content is not valid: " & ex.Message, 2)
         Exit Sub
      End Try
      RaiseEvent evFileChanged(Me)
   End Sub

   Private Sub WriteFile(abyContent As Byte())
      Dim aby As Byte() = Encrypt(abyContent)
      File.WriteAllBytes(m_sPath, aby)
      m_abyOnDisk = aby
      m_abyContent = abyContent
   End Sub

   Private Sub cActiveFile_evDispose() Handles Me.evDispose
      sh_loActiveFiles.Remove(Me)
      If m_oWatcher IsNot Nothing Then m_oWatcher.Dispose()
   End Sub

#Region "Encryption"
   Private Function Encrypt(abyPlain As Byte()) As Byte()
      If Len(m_sKey) = 0 Then Return abyPlain
      Dim abyNonce(If(m_eMethod = eEncryptionMethod.AES128EAX, 16, 12) - 1) As Byte
      Using oRng As RandomNumberGenerator = RandomNumberGenerator.Create()
         oRng.GetBytes(abyNonce)
      End Using
      Return abyNonce.Concat(RunCipher(True, abyNonce, abyPlain)).ToArray
   End Function

   Private Function Decrypt(aby As Byte()) As Byte()
      If Len(m_sKey) = 0 Then Return aby
      Dim iNonceLen As Integer = If(m_eMethod = eEncryptionMethod.AES128EAX, 16, 12)
      If aby.Length < iNonceLen + 16 Then Throw New InvalidDataException("The file is not encrypted")
      Return RunCipher(False, aby.Take(iNonceLen).ToArray, aby.Skip(iNonceLen).ToArray)
   End Function

   ''' <summary>
   ''' Encrypts (appending the tag) or decrypts (checking the tag; a wrong key throws).
   ''' </summary>
   Private Function RunCipher(bEncrypt As Boolean, abyNonce As Byte(), abyIn As Byte()) As Byte()
      Dim oCipher As IAeadBlockCipher
      If m_eMethod = eEncryptionMethod.AES128EAX Then
         oCipher = New EaxBlockCipher(New AesEngine())
      Else
         oCipher = New GcmBlockCipher(New AesEngine())
      End If
      oCipher.Init(bEncrypt, New AeadParameters(New KeyParameter(KeyBytes()), 128, abyNonce))
      Dim abyOut(oCipher.GetOutputSize(abyIn.Length) - 1) As Byte
      Dim iLen As Integer = oCipher.ProcessBytes(abyIn, 0, abyIn.Length, abyOut, 0)
      iLen += oCipher.DoFinal(abyOut, iLen)
      Return abyOut.Take(iLen).ToArray
   End Function

   Private Function KeyBytes() As Byte()
      If m_eMethod = eEncryptionMethod.AES128EAX Then
         Dim aby As Byte() = MellaVik.MellaVik.MideVia_String2ByteArray(m_sKey)
         If aby Is Nothing OrElse aby.Length <> 16 Then Throw New ArgumentException("The AES-128 key must give 16 bytes")
         Return aby
      End If
      Using oSha As SHA256 = SHA256.Create()
         Return oSha.ComputeHash(Text.Encoding.UTF8.GetBytes(m_sKey))
      End Using
   End Function
#End Region
End Class

''' <summary>
''' An active file whose content is text in the given encoding.
''' </summary>
Public Class cActiveFileString
   Inherits cActiveFile

   Private ReadOnly m_oEncoding As Text.Encoding

   ''' <summary>
   ''' The four options (True, True, True and False from the callers) and bForceEncryption (False) have no written
   ''' meaning; the file is always watched, created when missing, written on each set, and encrypted when a key is given.
   ''' </summary>
   Public Sub New(sPath As String, sTemplatePath As String, oEncoding As Text.Encoding, bOption1 As Boolean, bOption2 As Boolean, bOption3 As Boolean,
                  sKey As String, bForceEncryption As Boolean, bOption4 As Boolean, eMethod As eEncryptionMethod)
      MyBase.New(sPath, sTemplatePath, sKey, eMethod)
      m_oEncoding = If(oEncoding, Text.Encoding.Default)
   End Sub

   Public Property FileContent As String
      Get
         Return m_oEncoding.GetString(Content)
      End Get
      Set(value As String)
         Content = m_oEncoding.GetBytes(If(value, ""))
      End Set
   End Property
End Class
