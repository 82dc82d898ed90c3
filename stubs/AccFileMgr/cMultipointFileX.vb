' Stand-in for the vendor's AccFileMgr library: the multipoint file service, which wraps a native
' library there. Here System.IO does the work in the background: a file is copied to several
' destinations, or deleted, and each result comes back as an event on the creator's UI thread.
Imports System.IO
Imports System.Threading

''' <summary>
''' Copies and deletes files in the background. lEno in the events is 0 on success, else the low word of the error's
''' HResult (the Win32 error code where there is one), and sErrMsg tells the error.
''' </summary>
Public Class cMultipointFileX
   Inherits MellaVik.cMideViaClass

   Private Shared sh_oWorkers As SemaphoreSlim

   ''' <summary>
   ''' One per destination of CopyFile; sFilePathDst is the file that was written.
   ''' </summary>
   Public Event evMpfaCopy(sFilePathSrc As String, sFilePathDst As String, lEno As Integer, sErrMsg As String, sUsrData As String)
   Public Event evMpfaDelete(sFilePath As String, lEno As Integer, sErrMsg As String, sUsrData As String)

   ''' <summary>
   ''' Starts the service with at most uiMaxWorkers file operations at a time. The first two arguments are options of
   ''' the native library, which has no counterpart here.
   ''' </summary>
   Public Shared Sub MPF_Init(sOptions As String, bOption As Boolean, uiMaxWorkers As UInteger)
      If uiMaxWorkers = 0 Then Throw New ArgumentOutOfRangeException(NameOf(uiMaxWorkers))
      sh_oWorkers = New SemaphoreSlim(CInt(uiMaxWorkers))
   End Sub

   ''' <summary>
   ''' Stops the service; later operations report an error.
   ''' </summary>
   Public Shared Sub MPF_Shutdown()
      sh_oWorkers = Nothing
   End Sub

   ''' <summary>
   ''' Appends the sub path to each of the "|"-separated destinations and drops empty ones. Both "\" and "/" separate
   ''' folders; a last part "*" keeps the name of the file that is copied there.
   ''' </summary>
   Public Shared Function ValidateMultipleFilePath(sDstPaths As String, sSubPath As String) As String
      Dim losPaths As New List(Of String)
      For Each sDst As String In Split(If(sDstPaths, ""), "|")
         sDst = ToLocalPath(sDst.Trim)
         If sDst.Length > 0 Then
            losPaths.Add(sDst.TrimEnd(Path.DirectorySeparatorChar) & Path.DirectorySeparatorChar & ToLocalPath(If(sSubPath, "")).TrimStart(Path.DirectorySeparatorChar))
         End If
      Next
      Return String.Join("|", losPaths)
   End Function

   ''' <summary>
   ''' Copies the file to each "|"-separated destination (a file path, a folder, or a path ending in "*"), creating
   ''' missing folders and overwriting files; raises evMpfaCopy once per destination.
   ''' </summary>
   Public Sub CopyFile(sSrcPath As String, sDstPaths As String, sUsrData As String)
      For Each sDst As String In Split(If(sDstPaths, ""), "|")
         Dim sDstPath As String = ToLocalPath(sDst.Trim)
         If sDstPath.EndsWith("*") Then
            sDstPath = sDstPath.Substring(0, sDstPath.Length - 1) & Path.GetFileName(sSrcPath)
         ElseIf Directory.Exists(sDstPath) Then
            sDstPath = Path.Combine(sDstPath, Path.GetFileName(sSrcPath))
         End If
         RunAsync(Sub()
                     Directory.CreateDirectory(Path.GetDirectoryName(Path.GetFullPath(sDstPath)))
                     File.Copy(sSrcPath, sDstPath, True)
                  End Sub,
                  Sub(iEno, sErr) RaiseEvent evMpfaCopy(sSrcPath, sDstPath, iEno, sErr, sUsrData))
      Next
   End Sub

   ''' <summary>
   ''' Deletes the file; raises evMpfaDelete once.
   ''' </summary>
   Public Sub DeleteFile(sPath As String, sUsrData As String)
      RunAsync(Sub()
                  If Not File.Exists(sPath) Then Throw New FileNotFoundException("File not found", sPath)
                  File.Delete(sPath)
               End Sub,
               Sub(iEno, sErr) RaiseEvent evMpfaDelete(sPath, iEno, sErr, sUsrData))
   End Sub

   ''' <summary>
   ''' Runs the work on a worker and reports its result on the UI thread, unless this object has been disposed by then.
   ''' </summary>
   Private Sub RunAsync(oWork As Action, oReport As Action(Of Integer, String))
      Dim oWorkers As SemaphoreSlim = sh_oWorkers
      Task.Run(Sub()
                  Dim iEno As Integer = 0
                  Dim sErr As String = ""
                  Try
                     If oWorkers Is Nothing Then Throw New InvalidOperationException("MPF_Init has not been called")
                     oWorkers.Wait()
                     Try
                        oWork()
                     Finally
                        oWorkers.Release()
                     End Try
                  Catch ex As Exception
                     iEno = If((ex.HResult And &HFFFF) = 0, -1, ex.HResult And &HFFFF)
                     sErr = ex.Message
                  End Try
                  PostToUiThread(Sub()
                                    If Not IsDisposed Then oReport(iEno, sErr)
                                 End Sub)
               End Sub)
   End Sub

   Private Shared Function ToLocalPath(sPath As String) As String
      Return sPath.Replace("\"c, Path.DirectorySeparatorChar).Replace("/"c, Path.DirectorySeparatorChar)
   End Function
End Class
