' Stand-in for the vendor's MellaVik library: a combo box to choose a text encoding. Its items read
' "<code page>: <name>", with "0: Default Encoding" first; without items from the designer it lists
' the encodings the runtime offers.
Public Class ctlEncodingSelector
   Inherits ComboBox

   ''' <summary>
   ''' Raised when the user selects an encoding; sEncoding is its name, as SelectEncodingByName takes it.
   ''' </summary>
   Public Event evEncodingChanged(sender As Object, ByRef sEncoding As String)

   ''' <summary>
   ''' The selected encoding; the default encoding while nothing (or code page 0) is selected.
   ''' </summary>
   Public ReadOnly Property Encoding As System.Text.Encoding
      Get
         FillList()
         Dim iCodePage As Integer
         If Integer.TryParse(Text.Split(":"c)(0).Trim, iCodePage) AndAlso iCodePage > 0 Then
            Try
               Return System.Text.Encoding.GetEncoding(iCodePage)
            Catch ex As Exception
            End Try
         End If
         Return System.Text.Encoding.Default
      End Get
   End Property

   ''' <summary>
   ''' Selects the item of the encoding with this name (e.g. "utf-8"); an unknown name changes nothing.
   ''' </summary>
   Public Sub SelectEncodingByName(sName As String)
      FillList()
      Try
         Dim iCodePage As Integer = System.Text.Encoding.GetEncoding(sName).CodePage
         For i As Integer = 0 To Items.Count - 1
            If Items(i).ToString.Split(":"c)(0).Trim = iCodePage.ToString Then
               SelectedIndex = i
               Exit For
            End If
         Next
      Catch ex As ArgumentException
      End Try
   End Sub

   Private Sub FillList()
      If Items.Count = 0 Then
         Items.Add(String.Format("{0,5}: Default Encoding", 0))
         For Each oInfo In System.Text.Encoding.GetEncodings().OrderBy(Function(o) o.CodePage)
            Items.Add(String.Format("{0,5}: {1}", oInfo.CodePage, oInfo.GetEncoding().EncodingName))
         Next
         SelectedIndex = 0
      End If
   End Sub

   Protected Overrides Sub OnHandleCreated(e As EventArgs)
      MyBase.OnHandleCreated(e)
      If Not DesignMode Then FillList()
   End Sub

   Protected Overrides Sub OnSelectionChangeCommitted(e As EventArgs)
      MyBase.OnSelectionChangeCommitted(e)
      Dim sEncoding As String = Encoding.WebName
      RaiseEvent evEncodingChanged(Me, sEncoding)
   End Sub
End Class
