' Stand-in for the vendor's MellaVik library: a grid of Columns x Rows status LEDs, reached by
' index through Led(i), row by row.
Public Class ctlLedArray
   Inherits Control

   Private m_iColumns As Integer = 1
   Private m_iRows As Integer = 1
   Private m_colLeds As New List(Of ctlLed)

   Public Sub New()
      MyBase.New()
      SetStyle(ControlStyles.Selectable, False)
      CreateLeds()
   End Sub

   Public Property Columns As Integer
      Get
         Return m_iColumns
      End Get
      Set(value As Integer)
         m_iColumns = Math.Max(value, 1)
         CreateLeds()
      End Set
   End Property

   Public Property Rows As Integer
      Get
         Return m_iRows
      End Get
      Set(value As Integer)
         m_iRows = Math.Max(value, 1)
         CreateLeds()
      End Set
   End Property

   Public ReadOnly Property Led(i As Integer) As ctlLed
      Get
         Return m_colLeds(i)
      End Get
   End Property

   Private Sub CreateLeds()
      Do While m_colLeds.Count < m_iColumns * m_iRows
         m_colLeds.Add(New ctlLed)
         Controls.Add(m_colLeds(m_colLeds.Count - 1))
      Loop
      Do While m_colLeds.Count > m_iColumns * m_iRows
         m_colLeds(m_colLeds.Count - 1).Dispose()
         m_colLeds.RemoveAt(m_colLeds.Count - 1)
      Loop
      PlaceLeds()
   End Sub

   Private Sub PlaceLeds()
      Dim iW As Integer = Width \ m_iColumns
      Dim iH As Integer = Height \ m_iRows
      For i As Integer = 0 To m_colLeds.Count - 1
         m_colLeds(i).SetBounds((i Mod m_iColumns) * iW, (i \ m_iColumns) * iH, iW, iH)
      Next
   End Sub

   Protected Overrides Sub OnResize(e As EventArgs)
      MyBase.OnResize(e)
      PlaceLeds()
   End Sub
End Class
