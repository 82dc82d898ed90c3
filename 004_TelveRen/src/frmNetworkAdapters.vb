Imports System.Net.Sockets
Imports System.Net

''' <summary>
''' Picking an entry only hides the window, so the instance and its selection can still be read
''' through GetSelectedIp afterwards.
''' </summary>
Public Class frmNetworkAdapters


    ''' <summary>
    ''' Initialisiert eine neue Instanz des Formulars und fügt die Netzwerkadapter in die Liste.
    ''' </summary>
    Friend Sub New()

		' The list is filled here, so GetList has addresses even before the window is first shown.
		MyBase.New()

		' Aufruf zur Initialisierung des Windows Form-Designers.
        'Wichtig: InitializeComponent() muss bei Formularen immer nach einem Newaufruf stehen, sonst werden die Komponenten nicht sauber initialisiert.
		InitializeComponent()

        'Adapterliste füllen
        UpdateAdapterList()

	End Sub

    ''' <summary>
    ''' Gibt eine Liste der IP-Adressen aller verfügbarer Netzwerkadapter zurück.
    ''' </summary>
    ''' <returns>Array von Strings bestehend aus IP-Adressen.</returns>
    Public Function GetList() As String()

        'Adapterliste in Array konvertieren
        Return lbNetworkAdapter.Items.Cast(Of String).ToArray

    End Function


    ''' <summary>
    ''' Gibt die ausgewählte IP-Adresse als String zurück.
    ''' </summary>
    ''' <returns>Ausgewählte IP-Adresse.</returns>
    Public Function GetSelectedIp() As String

        ' Returns Nothing when no address is selected. An address that the refill at each
        ' activation no longer lists is dropped from the selection.
        Return lbNetworkAdapter.SelectedItem?.ToString

    End Function


	'Wird bei einem Sprachwechsel ausgeführt
	Private Sub Me_evLanguage() Handles Me.evLanguage

		'Formulartitel setzen
		Me.Text = " " & MellaVik.MellaVik.MideVia_AppFamily & " " & MellaVik.MellaVik.MideVia_AppComponent & " - " & f_ml.GetRow(43, "Auswahl IP-Adresse")

	End Sub


    ''' <summary>
    ''' Wird für jede Fokus-Aktivierung ausgeführt. Hier hauptsächlich dafür zuständig das aktualisieren der Adapterliste beim Klick.
    ''' </summary>
    Private Sub frmNetworkAdapters_Activated(ByVal eventSender As Object, ByVal eventArgs As System.EventArgs) Handles MyBase.Activated
        'Adapterliste aktualisieren
        UpdateAdapterList()

    End Sub


    ''' <summary>
    ''' Wird beim auswählen eines Adapters ausgeführt.
    ''' </summary>
    Private Sub lbNetworkAdapter_SelectedIndexChanged(ByVal eventSender As Object, ByVal eventArgs As System.EventArgs) Handles lbNetworkAdapter.SelectedIndexChanged
        'Fenster schließen
        Me.Hide()

    End Sub


    ''' <summary>
    ''' Aktualisiert die Liste der Netzwerkadapter.
    ''' </summary>
    Private Sub UpdateAdapterList()
        ' The refill keeps the selection and is no pick, so it does not hide the window.
        Dim sSelectedIp As String = GetSelectedIp()
        RemoveHandler lbNetworkAdapter.SelectedIndexChanged, AddressOf lbNetworkAdapter_SelectedIndexChanged

        'ListBox leeren
        lbNetworkAdapter.Items.Clear()

        'Netzwerkadapter holen
        Dim Addresses As IPAddress() = Dns.GetHostAddresses(Dns.GetHostName)

        For Each Ip As IPAddress In Addresses
            ' Only IPv4 addresses are kept and IPv6 ones are skipped. The list is empty when the
            ' host has no IPv4 address.
            If Ip.AddressFamily = AddressFamily.InterNetwork Then lbNetworkAdapter.Items.Add(Ip.ToString)
        Next

        lbNetworkAdapter.SelectedItem = sSelectedIp
        AddHandler lbNetworkAdapter.SelectedIndexChanged, AddressOf lbNetworkAdapter_SelectedIndexChanged
    End Sub


End Class
