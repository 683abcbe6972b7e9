Option Compare Text

''' <summary>
''' Front end used by the application: init stores the office name, login builds a fresh Hardlock
''' and decides whether softlock mode applies, and check and Logout forward to that instance.
''' </summary>
Class clsHardlockMan
  Private m_HLKlasse As Hardlock
  Private m_hls As Short
  Private m_AppId As Short
  Private BueroName As String

  ''' <summary>
  ''' login must run first, because it creates m_HLKlasse and stores the hls and AppId values passed
  ''' on here.
  ''' </summary>
  Public Function check(ByVal BenutzerZul As Short) As Boolean
    Return m_HLKlasse.checkHardlock(m_hls, m_AppId, BenutzerZul)
  End Function

  Public Sub init(ByVal Bueroname_in As String)
    BueroName = Bueroname_in
  End Sub

  Public Sub Logout()
    On Error Resume Next
    If Not m_HLKlasse Is Nothing Then m_HLKlasse.Logout()
  End Sub

  ''' <summary>
  ''' An hls of 0, or the environment variable Softlock set to "1", selects softlock mode and skips
  ''' all dongle calls. Otherwise the result is True only if the status is still within 2 to 4 after
  ''' both login and Test.
  ''' </summary>
  Public Function login(ByVal AppId As Short, ByVal BenutzerZul As Short, ByVal hls As Short) As Boolean
    Dim st As Short

    m_hls = hls
    m_AppId = AppId

    Dim Softlock As Boolean = hls = 0

    If Not Softlock And Environ("Softlock") = "1" Then
      MessageBox.Show("Hinweis: Ihre Softlock-Lizenz muss demnächst durch eine neue Variante ersetzt werden. Für das weitere Vorgehen wenden Sie sich bitte an unseren Support.", "Geo8", MessageBoxButtons.OK, MessageBoxIcon.Information)
      Softlock = True
    End If

    m_HLKlasse = New Hardlock()
    m_HLKlasse.Softlock = Softlock
    m_HLKlasse.hls = hls

    If Softlock = False Then
      With m_HLKlasse
        .AppId = AppId
        .BueroName = BueroName
        .hls = hls
        .login()
        st = .HLStatus
        ' For example, a status of 1 after login skips Test and returns False, while a status of 4
        ' (check skipped) runs Test, which then does nothing.
        If st >= 2 And st <= 4 Then
          ' Bei mehrfachem Start des Budgetmoduls trotz vorher 2 gelöschter Sitzungen wird ein Benutzer zu viel gefunden
          .Test(BenutzerZul)
          st = .HLStatus
          Softlock = st >= 2 And st <= 4
        End If
      End With
    End If


    Return Softlock
  End Function

End Class
