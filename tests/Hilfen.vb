Imports System.IO
Imports System.Net.Sockets
Imports System.Reflection

''' <summary>
''' Paths of the built parts, and the port check the tests wait with.
''' </summary>
Friend Module Umgebung

    Public ReadOnly Konfiguration As String = New DirectoryInfo(AppDomain.CurrentDomain.BaseDirectory).Parent.Name
    Public ReadOnly Wurzel As String = Path.GetFullPath(Path.Combine(AppDomain.CurrentDomain.BaseDirectory, "..", "..", "..", ".."))

    Public Function PortOffen(Port As Integer) As Boolean
        Try
            Using Verbindung As New TcpClient("127.0.0.1", Port)
                Return True
            End Using
        Catch ex As SocketException
            Return False
        End Try
    End Function

    Public Function Warten(Bedingung As Func(Of Boolean), Sekunden As Integer) As Boolean
        Dim Start As Date = Now
        Do Until Bedingung()
            If Now.Subtract(Start).TotalSeconds > Sekunden Then Return False
            Application.DoEvents()
            Threading.Thread.Sleep(100)
        Loop
        Return True
    End Function

End Module

''' <summary>
''' A stand-in server of stubs/ (a .NET program) started for a test, with the certificate that tests/run
''' made and trusted (STANDIN_ZERTIFIKAT); it is ended when the test disposes it.
''' </summary>
Friend NotInheritable Class StandIn
    Implements IDisposable

    Private ReadOnly Prozess As Process

    Public Sub New(Projekt As String, Port As Integer, Ordner As String)
        Dim Programm As String = Path.Combine(Wurzel, "stubs", Projekt, "bin", Konfiguration, "net10.0", Projekt & ".dll")
        Dim Start As New ProcessStartInfo("dotnet", $"""{Programm}"" {Port} ""{Environment.GetEnvironmentVariable("STANDIN_ZERTIFIKAT")}"" ""{Ordner}""") With {.UseShellExecute = False}
        Dim OpenSsl As String = Path.Combine(Wurzel, "stubs", Projekt, "openssl.cnf")
        If File.Exists(OpenSsl) Then Start.EnvironmentVariables("OPENSSL_CONF") = OpenSsl
        Prozess = Process.Start(Start)
        Assert.True(Warten(Function() PortOffen(Port), 30))
    End Sub

    Public Sub Dispose() Implements IDisposable.Dispose
        Prozess.Kill()
        Prozess.WaitForExit()
    End Sub

End Class

''' <summary>
''' Answers the modal windows that the library opens, in the order they appear: a WinForms timer on the
''' test's thread hands each newly shown window to the next answer, or closes it when none is left.
''' Gesehen holds each window's message (a message box's text, else its title).
''' </summary>
Friend NotInheritable Class Dialoge
    Implements IDisposable

    Private WithEvents Uhr As New Timer With {.Interval = 100}
    Private ReadOnly Antworten As Queue(Of Action(Of Form))
    Private ReadOnly Behandelt As New HashSet(Of Form)
    Public ReadOnly Gesehen As New List(Of String)

    Public Sub New(ParamArray Antworten As Action(Of Form)())
        Me.Antworten = New Queue(Of Action(Of Form))(Antworten)
        Uhr.Start()
    End Sub

    Private Sub Uhr_Tick(sender As Object, e As EventArgs) Handles Uhr.Tick
        For Each Fenster As Form In Application.OpenForms.Cast(Of Form)().ToList()
            If Fenster.Visible AndAlso Behandelt.Add(Fenster) Then
                Dim Text As FieldInfo = Fenster.GetType().GetField("msgbox_text", BindingFlags.NonPublic Or BindingFlags.Instance)
                Gesehen.Add(If(Text Is Nothing, Fenster.Text, CStr(Text.GetValue(Fenster))))
                Dim Antwort As Action(Of Form) = If(Antworten.Count > 0, Antworten.Dequeue(), Sub(f) f.Close())
                Fenster.BeginInvoke(Sub() Antwort(Fenster)) ' outside the tick, so that the timer answers the windows it opens
            End If
        Next
    End Sub

    Public Sub Dispose() Implements IDisposable.Dispose
        Uhr.Dispose()
    End Sub

End Class
