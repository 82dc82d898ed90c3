' Manages a list of port ranges on a form, with each range written as text such as "80" or
' "1000-2000". The ranges are kept sorted by start port and shown in a list box. Every change goes
' through RefreshList, which rebuilds the list box, recomputes a merged set of overlapping or
' adjacent ranges, and raises evPortListChanged with a comma-joined config string. SetPortList
' loads a config string in that same format. IsReserved checks ports against the stored ranges,
' with the answer inverted in whitelist mode. The constructor calls RefreshList, so
' evPortListChanged is raised before a caller can attach a handler.
Imports MellaVik

Public Class frmReservedIpPorts
    Inherits MellaVik.MideViaForm

    Public Sub New()
        InitializeComponent()
        RefreshList()
        ValidatePortSpec()
    End Sub

    Public Event evPortListChanged(ByVal sender As Object, ByVal sCfgData As String)
    Public Event evWhitelistModeChanged(ByVal sender As Object)

    Public Function IsReserved(ByVal uiPort As UInteger) As Boolean
        ' Bounds are inclusive, so 1000-2000 matches both 1000 and 2000. In whitelist mode the
        ' result flips: with the list "80", port 80 is not reserved and every other port is.
        Dim IsPortFound As Boolean = m_loprReservedRanges.Any(Function(pr) uiPort >= pr.StartPort AndAlso uiPort <= pr.EndPort)
        If chbWhitelist.Checked Then
            Return Not IsPortFound
        Else
            Return IsPortFound
        End If
    End Function

    ''' <summary>
    ''' Replaces the whole list, and empty or whitespace input leaves it empty. Malformed items are
    ''' skipped without notice, so "80, x, 1000-2000" yields two ranges. Unlike AddRange, this path
    ''' does not drop exact duplicates.
    ''' </summary>
    Public Sub SetPortList(ByVal sPortList As String)
        m_loprReservedRanges.Clear()
        If Not String.IsNullOrWhiteSpace(sPortList) Then
            Dim Items As String() = sPortList.Split(",")
            For Each sItem As String In Items
                Dim uiStartPort As UInteger
                Dim uiEndPort As UInteger
                If TryParsePortSpec(sItem.Trim(), uiStartPort, uiEndPort) Then
                    m_loprReservedRanges.Add(New strucPortRange(uiStartPort, uiEndPort))
                End If
            Next
            ' Sorting keeps the list box order, the config string and the RemoveAt index in
            ' lbPortRanges_KeyDown aligned with this list.
            m_loprReservedRanges = m_loprReservedRanges.OrderBy(Function(pr) pr.StartPort).ToList()
        End If
        RefreshList()
    End Sub

    Private Sub tbPortSpec_TextChanged(sender As Object, e As EventArgs) Handles tbPortSpec.TextChanged
        ValidatePortSpec()
    End Sub

    Private Sub tbPortSpec_KeyDown(sender As Object, e As KeyEventArgs) Handles tbPortSpec.KeyDown
        If e.KeyCode = Keys.Enter Then
            AddPortSpec()
            ' Keeps the Enter key from being passed on to the text box.
            e.SuppressKeyPress = True
        End If
    End Sub

    Private Sub lbPortRanges_KeyDown(sender As Object, e As KeyEventArgs) Handles lbPortRanges.KeyDown
        If e.KeyCode = Keys.Delete AndAlso lbPortRanges.SelectedIndex >= 0 Then
            ' RefreshList fills the list box from this list in the same order, so the selected
            ' index addresses the same range.
            m_loprReservedRanges.RemoveAt(lbPortRanges.SelectedIndex)
            RefreshList()
        End If
    End Sub

    Private Sub lbPortRanges_SelectedIndexChanged(sender As Object, e As EventArgs) Handles lbPortRanges.SelectedIndexChanged
        ' Copies the selection into the text box, so cbDel can remove it. A cleared selection
        ' yields Nothing, which empties the box.
        tbPortSpec.Text = lbPortRanges.SelectedItem?.ToString()
    End Sub

    Private Sub cbAdd_Click(sender As Object, e As EventArgs) Handles cbAdd.Click
        ' The yellow highlight lasts only while the handler runs and is reset at the end.
        cbAdd.BackColor = Color.Yellow
        If Len(tbPortSpec.Text) = 0 Then
            MsgBox(MultiLang_Text(60, "Geben Sie zuerst in das Textfeld rechts neben dieser Schaltfläche den Port oder Portbereich ein, den Sie hinzufügen möchten"))
        Else
            AddPortSpec()
        End If

        cbAdd.BackColor = SystemColors.Control
    End Sub

    Private Sub cbDel_Click(sender As Object, e As EventArgs) Handles cbDel.Click
        cbDel.BackColor = Color.Yellow
        If Len(tbPortSpec.Text) = 0 Then
            MsgBox(MultiLang_Text(61, "Geben Sie zuerst in das Textfeld links neben dieser Schaltfläche den Port oder Portbereich ein, den Sie löschen möchten"))
        Else
            Dim uiStartPort As UInteger
            Dim uiEndPort As UInteger
            If TryParsePortSpec(tbPortSpec.Text.Trim(), uiStartPort, uiEndPort) Then
                ' Removes exact matches only: entering "80" does not remove port 80 from a range
                ' 1-100.
                m_loprReservedRanges.RemoveAll(Function(pr) pr.StartPort = uiStartPort AndAlso pr.EndPort = uiEndPort)
                RefreshList()
                tbPortSpec.Text = ""
            End If
        End If

        cbDel.BackColor = SystemColors.Control
    End Sub

    Private Sub cbClr_Click(sender As Object, e As EventArgs) Handles cbClr.Click
        If MessageBox.Show(MultiLang_Text(71, "Möchten Sie wirklich alle Einträge löschen?"), Me.Text, MessageBoxButtons.YesNo, MessageBoxIcon.Question) = DialogResult.Yes Then
            m_loprReservedRanges.Clear()
            RefreshList()
        End If
    End Sub

    Private Sub chbWhitelist_CheckedChanged(sender As Object, e As EventArgs) Handles chbWhitelist.CheckedChanged
        RaiseEvent evWhitelistModeChanged(Me)
    End Sub

    Private Sub cbInfo_Click(sender As Object, e As EventArgs) Handles cbInfo.Click
        ' Build sAddData
        Dim sAddData As New List(Of String)()

        ' merge
        If m_loprReservedRanges.Count > m_loprMergedRanges.Count Then
            sAddData.Add(MultiLang_Text(67, "Bereiche zusammenführen zu: %0", String.Join(", ", m_loprMergedRanges)))
        End If

        ' A single port is proposed for removal when a merged range covers it and is strictly
        ' wider. For example, 80 together with 1-100 merges into 1-100, so 80 is listed.
        For Each prSingle In m_loprReservedRanges.Where(Function(prReserved) prReserved.StartPort = prReserved.EndPort)
            If m_loprMergedRanges.Any(Function(prMerged) prMerged.StartPort <= prSingle.StartPort AndAlso prMerged.EndPort >= prSingle.EndPort AndAlso
                                                            (prMerged.StartPort < prSingle.StartPort OrElse prMerged.EndPort > prSingle.EndPort)) Then
                sAddData.Add(MultiLang_Text(68, "Einzelnen Port %0 entfernen", CStr(prSingle.StartPort)))
            End If
        Next

        If MessageBox.Show(MultiLang_Text(69, "Vorschläge für Verbesserungen:") &
                           Environment.NewLine & String.Join(Environment.NewLine, sAddData) & Environment.NewLine &
                           Environment.NewLine & MultiLang_Text(70, "Änderungen übernehmen?"), Me.Text, MessageBoxButtons.YesNo, MessageBoxIcon.Question) = DialogResult.Yes Then
            ' Accepting replaces every range with the merged list, which CheckForImprovements
            ' already built in start-port order.
            m_loprReservedRanges = m_loprMergedRanges.ToList
            RefreshList()
        End If
    End Sub

#Region "Privates"

    ''' <summary>
    ''' Holds an inclusive range, where equal start and end means a single port. ToString writes the
    ''' same forms that TryParsePortSpec accepts, so the config text round-trips.
    ''' </summary>
    Private Structure strucPortRange
        Public StartPort As UInteger
        Public EndPort As UInteger

        Public Sub New(ByVal s As UInteger, ByVal e As UInteger)
            StartPort = s
            EndPort = e
        End Sub

        Public Overrides Function ToString() As String
            If StartPort <> EndPort Then
                Return $"{StartPort}-{EndPort}"
            Else
                Return StartPort.ToString()
            End If
        End Function
    End Structure

    Private m_loprReservedRanges As New List(Of strucPortRange)
    ''' <summary>
    ''' Rebuilt by CheckForImprovements on each RefreshList, and read by cbInfo_Click.
    ''' </summary>
    Private m_loprMergedRanges As New List(Of strucPortRange)

    Private Sub ValidatePortSpec()
        Dim startPort As UInteger, endPort As UInteger
        ' Empty text counts as valid, so clearing the box does not turn it red.
        If String.IsNullOrWhiteSpace(tbPortSpec.Text) OrElse TryParsePortSpec(tbPortSpec.Text.Trim(), startPort, endPort) Then
            tbPortSpec.BackColor = SystemColors.Window
        Else
            tbPortSpec.BackColor = Color.LightCoral
        End If
    End Sub

    Private Function TryParsePortSpec(ByVal sPortSpec As String, ByRef uiStartPort As UInteger, ByRef uiEndPort As UInteger) As Boolean
        uiStartPort = 0
        uiEndPort = 0
        If String.IsNullOrWhiteSpace(sPortSpec) Then Return False

        ' Parts are trimmed, so "1000 - 2000" parses. "1-2-3" has three parts and fails. "-5" has
        ' an empty first part and also fails.
        Dim sRangeParts As String() = sPortSpec.Split("-")
        Dim rangeParts As String() = sRangeParts.Select(Function(t) t.Trim()).ToArray()

        If rangeParts.Length = 1 Then
            Dim port As UInteger
            If UInteger.TryParse(rangeParts(0), port) AndAlso port <= 65535 Then
                uiStartPort = port
                uiEndPort = port
                Return True
            End If
        ElseIf rangeParts.Length = 2 Then
            Dim startPort As UInteger, endPort As UInteger
            If UInteger.TryParse(rangeParts(0), startPort) AndAlso startPort <= 65535 AndAlso
                UInteger.TryParse(rangeParts(1), endPort) AndAlso endPort <= 65535 AndAlso endPort >= startPort Then
                uiStartPort = startPort
                uiEndPort = endPort
                Return True
            End If
        End If

        Return False
    End Function

    Private Sub AddPortSpec()
        Dim startPort As UInteger, endPort As UInteger
        If TryParsePortSpec(tbPortSpec.Text.Trim(), startPort, endPort) Then
            AddRange(startPort, endPort)
            RefreshList()
            tbPortSpec.Text = ""
        End If
    End Sub

    Private Sub AddRange(ByVal uiStartPort As UInteger, ByVal uiEndPort As UInteger)
        ' Only exact duplicates are skipped. Overlapping ranges are kept and then reported through
        ' the merge suggestions.
        If Not m_loprReservedRanges.Any(Function(pr) pr.StartPort = uiStartPort AndAlso pr.EndPort = uiEndPort) Then
            m_loprReservedRanges.Add(New strucPortRange(uiStartPort, uiEndPort))
            m_loprReservedRanges = m_loprReservedRanges.OrderBy(Function(pr) pr.StartPort).ToList()
        End If
    End Sub

    Private Sub RefreshList()
        lbPortRanges.Items.Clear()
        For Each pr As strucPortRange In m_loprReservedRanges
            lbPortRanges.Items.Add(pr.ToString())
        Next
        ' The merge is computed before the event fires, so cbInfo's visibility is up to date when
        ' handlers run.
        CheckForImprovements()

        ' For example, ranges 80 and 1000-2000 produce "80,1000-2000".
        Dim sCfgData As String = String.Join(",", m_loprReservedRanges.Select(Function(pr) pr.ToString()))
        RaiseEvent evPortListChanged(Me, sCfgData)
    End Sub

    Private Sub CheckForImprovements()
        Dim loprSortedReservedRanges As List(Of strucPortRange) = m_loprReservedRanges.OrderBy(Function(pr) pr.StartPort).ToList()

        m_loprMergedRanges = New List(Of strucPortRange)()
        For Each pr As strucPortRange In loprSortedReservedRanges
            If m_loprMergedRanges.Count = 0 Then
                m_loprMergedRanges.Add(pr)
            Else
                Dim lastMerged As strucPortRange = m_loprMergedRanges.Last
                ' Adjacent ranges merge as well: 1-10 and 11-20 become 1-20, while 1-10 and 12-20
                ' stay separate. The +1 cannot overflow because ports are capped at 65535.
                If pr.StartPort <= lastMerged.EndPort + 1 Then
                    lastMerged.EndPort = Math.Max(lastMerged.EndPort, pr.EndPort)
                    ' strucPortRange is a value type, so the modified copy must be written back
                    ' into the list.
                    m_loprMergedRanges(m_loprMergedRanges.Count - 1) = lastMerged
                Else
                    m_loprMergedRanges.Add(pr)
                End If
            End If
        Next

        ' The info button shows when merging would change anything. That means fewer ranges, or
        ' the same count with different text.
        cbInfo.Visible = If(loprSortedReservedRanges.Count = m_loprMergedRanges.Count,
            Not loprSortedReservedRanges.Select(Function(pr) pr.ToString()).SequenceEqual(m_loprMergedRanges.Select(Function(pr) pr.ToString())), True)
    End Sub

#End Region
End Class
