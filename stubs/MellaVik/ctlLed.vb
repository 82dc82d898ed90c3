' Stand-in for the vendor's MellaVik library: one status LED, a coloured dot whose tool tip shows
' the caption and the text.
Public Class ctlLed
   Inherits Control

   Public Enum LEDSTATUS
      LEDstatInit
      LEDstatOk
      LEDstatErr
      LEDstatProcessing
   End Enum

   Private m_eStatus As LEDSTATUS = LEDSTATUS.LEDstatInit
   Private m_sText As String = ""
   Private m_sCaption As String = ""
   Private m_oToolTip As New ToolTip

   Public Sub New()
      MyBase.New()
      SetStyle(ControlStyles.OptimizedDoubleBuffer Or ControlStyles.ResizeRedraw, True)
      SetStyle(ControlStyles.Selectable, False)
   End Sub

   Public Property LedText As String
      Get
         Return m_sText
      End Get
      Set(value As String)
         m_sText = value
         UpdateToolTip()
      End Set
   End Property

   Public Property LedCaption As String
      Get
         Return m_sCaption
      End Get
      Set(value As String)
         m_sCaption = value
         UpdateToolTip()
      End Set
   End Property

   ''' <summary>
   ''' Status shown by the colour. The callers always pass False for bFlag; it changes nothing here.
   ''' </summary>
   Public Property LedStat(bFlag As Boolean) As LEDSTATUS
      Get
         Return m_eStatus
      End Get
      Set(value As LEDSTATUS)
         m_eStatus = value
         Invalidate()
      End Set
   End Property

   Private Sub UpdateToolTip()
      m_oToolTip.ToolTipTitle = m_sCaption
      m_oToolTip.SetToolTip(Me, m_sText)
   End Sub

   Protected Overrides Sub OnPaint(e As PaintEventArgs)
      MyBase.OnPaint(e)
      Dim oColor As Color
      Select Case m_eStatus
         Case LEDSTATUS.LEDstatOk : oColor = Color.Lime
         Case LEDSTATUS.LEDstatErr : oColor = Color.Red
         Case LEDSTATUS.LEDstatProcessing : oColor = Color.Yellow
         Case Else : oColor = Color.Gray
      End Select
      Dim iD As Integer = Math.Max(Math.Min(Width, Height) - 4, 2)
      e.Graphics.SmoothingMode = Drawing2D.SmoothingMode.AntiAlias
      Using oBrush As New SolidBrush(oColor)
         e.Graphics.FillEllipse(oBrush, (Width - iD) \ 2, (Height - iD) \ 2, iD, iD)
      End Using
      e.Graphics.DrawEllipse(Pens.DimGray, (Width - iD) \ 2, (Height - iD) \ 2, iD, iD)
   End Sub

   Protected Overrides Sub Dispose(disposing As Boolean)
      If disposing Then m_oToolTip.Dispose()
      MyBase.Dispose(disposing)
   End Sub
End Class
