' Installs the hardlock driver service from a WPF window without any user input. The constructor
' starts Installieren on a background task, and Log marshals each status line back to the UI
' thread. Installieren kills the tray process, stops and deletes any existing service, wipes and
' recreates the install folder, extracts the embedded .dll and .exe resources into it, registers
' the service with sc.exe and starts it. The order matters because the old service must be stopped
' and deleted before its files can be removed. Both success and failure end by killing the
' process.
Imports System.ServiceProcess
Imports System.Threading

Class MainWindow

    Public Sub New()

        InitializeComponent()

        ' Needed because the success dialog at the end uses the WinForms MessageBox.
        System.Windows.Forms.Application.EnableVisualStyles()

        ' Runs the installer on the thread pool so the constructor returns and the Sleep calls
        ' inside do not freeze the window.
        Task.Factory.StartNew(Sub()
                                  Installieren()
                              End Sub)


    End Sub

    Private Sub Log(txt As String)

        ' Invoke is needed because callers run on the background task, and each call overwrites
        ' the label, so only the latest message stays visible.
        Me.Dispatcher.Invoke(Sub()
                                 lblLog.Content = txt

                             End Sub)

    End Sub

    ''' <summary>
    ''' For input Win32_LogicalDisk.DeviceID="C:" it returns C:, and it throws if fewer than two
    ''' quotes are present, since the computed length goes negative.
    ''' </summary>
    Private Shared Function getValueInQuotes(ByVal inValue As String) As String
        Dim sPos As Integer = 0
        Dim ePos As Integer = 0
        'get substring betwen start and end quotes
        sPos = inValue.IndexOf("""")
        ePos = inValue.IndexOf("""", sPos + 1)
        Return inValue.Substring(sPos + 1, ePos - sPos - 1)
    End Function

    ''' <summary>
    ''' Maps each logical drive to its physical disk and returns True as soon as a USB disk's drive
    ''' root holds the marker file.
    ''' </summary>
    Private Function HardlockAngeschlossen() As Boolean
        Dim WMIPartitionquery As New System.Management.ManagementObjectSearcher("SELECT * FROM Win32_LogicalDiskToPartition")
        Dim Partitionsangaben() As String = Nothing
        Dim Laufwerk As String
        Dim Plattennummer As String

        For Each WMIPartition As System.Management.ManagementObject In WMIPartitionquery.[Get]()
            Partitionsangaben = Nothing
            Laufwerk = getValueInQuotes(WMIPartition("Dependent").ToString())
            Partitionsangaben = getValueInQuotes(WMIPartition("Antecedent").ToString()).Split(",")
            ' WMI partition IDs look like Disk #1, Partition #0, so removing the first six
            ' characters leaves the disk number 1.
            Plattennummer = Partitionsangaben(0).Remove(0, 6).Trim

            Dim diskquery As New System.Management.ManagementObjectSearcher("SELECT * FROM Win32_DiskDrive where InterfaceType='USB'")
            For Each disk As System.Management.ManagementObject In diskquery.[Get]()

                ' The disk's Name has the form \\.\PHYSICALDRIVE1, which is compared with the
                ' number taken from the partition.
                If disk("Name").ToString = "\\.\PHYSICALDRIVE" + Plattennummer And disk("InterfaceType").ToString = "USB" Then
                    Dim TextDateiName As String = IO.Path.Combine(Laufwerk, "$GSUSBHLW$")
                    If IO.File.Exists(TextDateiName) Then
                        Return True
                    End If

                End If

            Next
        Next

        Return False

    End Function


    Private Sub Installieren()
        Dim Installationsordner As String = ""

        Try
            'um problem mit laufender tray-app zu bewältigen:
            Dim mistprozesse = Process.GetProcessesByName("Ixritra USB Hardlock Server Tray")

            For Each proc In mistprozesse
                proc.Kill()
            Next

            Log("IXRITRA USB Hardlock Setup" + vbCrLf)
            Log("Überprüfe Treiber Status")


            ' Service_Status reports Stopped when the service is absent, so a first install skips
            ' the stop.
            If Service_Status("IXRITRA Hardlock") = ServiceProcess.ServiceControllerStatus.Running Then
                Log("Stoppe Treiber")
                Service_Start_Stop("IXRITRA Hardlock", False)
            End If


            ' Resolves to the machine-wide ProgramData folder, so the IXRITRA parent must exist
            ' before the subfolder is added.
            Installationsordner = IO.Path.Combine(Environment.GetFolderPath(Environment.SpecialFolder.CommonApplicationData), "IXRITRA")
            If IO.Directory.Exists(Installationsordner) = False Then
                IO.Directory.CreateDirectory(Installationsordner)
            End If
            Installationsordner = IO.Path.Combine(Installationsordner, "IXRITRA Hardlock")

            Log("Installations-Verzeichnis: " + Installationsordner)

            If IO.Directory.Exists(Installationsordner) = False Then
                IO.Directory.CreateDirectory(Installationsordner)
            End If

            Log("vorhandene Treiber werden gesucht und gestoppt...")
            ' These fixed pauses give the asynchronous service stop and the sc delete time to
            ' settle before the folder is deleted.
            System.Threading.Thread.Sleep(2000)
            ' The delete only runs if an older service exe is present in the folder.
            DienstDeinstallieren(IO.Path.Combine(Installationsordner, "Ixritra USB Hardlock Server Dienst.exe"))
            Threading.Thread.Sleep(5000)

            Log("Installiere neue Hardlock-Treiber...")

            'alles was in installieren-Ordner ist löschen:

            If IO.Directory.Exists(Installationsordner) = True Then
                ' The recursive delete removes every leftover file, so the folder holds only
                ' freshly extracted resources.
                IO.Directory.Delete(Installationsordner, True)
                Threading.Thread.Sleep(100)
            End If

            IO.Directory.CreateDirectory(Installationsordner)

            'files rein:
            DateienKopieren(Installationsordner)
            'dienst installieren
            DienstInstallieren(IO.Path.Combine(Installationsordner, "Ixritra USB Hardlock Server Dienst.exe"))

            Log("Hardlock-Treiber wird installiert...")

            'dienst neu starten
            Service_Start_Stop("IXRITRA Hardlock", True)

        Catch ex As Exception
            ' Any failure in the steps above, including a nonzero sc create exit code, lands here.
            MsgBox(ex.ToString + vbCrLf + vbCrLf + Installationsordner, MsgBoxStyle.OkOnly, "Hardlock-Treiber")
            ' Killing the process ensures the success dialog below is never reached after an
            ' error.
            Process.GetCurrentProcess.Kill()
        End Try

        ' Shown on the UI thread, after which the process ends without further cleanup.
        Me.Dispatcher.Invoke(Sub()
                                 System.Windows.Forms.MessageBox.Show("Hardlock Treiber erfolgreich installiert.", "IXRITRA", System.Windows.Forms.MessageBoxButtons.OK, System.Windows.Forms.MessageBoxIcon.Information)
                                 Process.GetCurrentProcess.Kill()

                             End Sub)

    End Sub

    ''' <summary>
    ''' Each .dll or .exe resource is written under its full manifest resource name, and existing
    ''' files are overwritten.
    ''' </summary>
    Private Sub DateienKopieren(ByVal ZielOrdner As String)
        Dim Ressourcennamen() As String
        Dim currentAssembly As Reflection.Assembly

        currentAssembly = Reflection.Assembly.GetExecutingAssembly()

        Ressourcennamen = currentAssembly.GetManifestResourceNames()

        For Each Ressourcenname As String In Ressourcennamen

            If Ressourcenname.ToLower.EndsWith(".dll") Or Ressourcenname.ToLower.EndsWith(".exe") Then

                Using stream = currentAssembly.GetManifestResourceStream(Ressourcenname)
                    ' in ein Byte-Array umwandeln
                    Dim b As Byte() = New Byte(CInt(stream.Length - 1)) {}
                    stream.Read(b, 0, b.Length)

                    ' Dateiinhalt als Byte-Array auf die Festplatte schreiben
                    IO.File.WriteAllBytes(System.IO.Path.Combine(ZielOrdner, Ressourcenname), b)

                End Using

            End If


        Next

    End Sub

    Private Sub DienstInstallieren(ByVal DienstPfad As String)

        Using p As New Process()

            p.StartInfo.WorkingDirectory = IO.Path.GetDirectoryName(DienstPfad)
            p.StartInfo.FileName = "sc.exe"
            ' sc.exe needs the space after binPath= and start=, and the quotes keep paths with
            ' spaces intact.
            p.StartInfo.Arguments = "create " & Chr(34) & "IXRITRA Hardlock" & Chr(34) & " " & "binPath= " & Chr(34) & DienstPfad & Chr(34) & " start=  auto"
            p.StartInfo.CreateNoWindow = True
            p.StartInfo.WindowStyle = ProcessWindowStyle.Hidden
            p.StartInfo.UseShellExecute = False
            p.Start()

            p.WaitForExit()
            ' Turning a nonzero exit code into an exception sends the install into Installieren's
            ' failure path.
            If p.ExitCode <> 0 Then Throw New Exception("sc.exe create: Fehlercode " & p.ExitCode)
        End Using

    End Sub
    ''' <summary>
    ''' Errors are only shown, not rethrown, and the sc exit code is ignored, so installation
    ''' continues even if the delete fails.
    ''' </summary>
    Private Sub DienstDeinstallieren(ByVal DienstPfad As String)
        Try
            If IO.File.Exists(DienstPfad) = True Then

                Using p As New Process()

                    p.StartInfo.WorkingDirectory = IO.Path.GetDirectoryName(DienstPfad)
                    p.StartInfo.FileName = "sc.exe"
                    p.StartInfo.Arguments = "delete " & Chr(34) & "IXRITRA Hardlock" & Chr(34)
                    p.StartInfo.CreateNoWindow = True
                    p.StartInfo.WindowStyle = ProcessWindowStyle.Hidden
                    p.StartInfo.UseShellExecute = False
                    p.Start()

                    p.WaitForExit()
                End Using

            End If
        Catch ex As Exception
            MsgBox(ex.ToString, MsgBoxStyle.OkOnly, "Hardlock-Treiber")

        End Try

    End Sub

    ''' <summary>
    ''' Scans all local services for an exact name match and returns Stopped when none matches or
    ''' enumeration fails.
    ''' </summary>
    Private Function Service_Status(ByVal ServiceName As String) As ServiceProcess.ServiceControllerStatus

        Try


            Dim Services As ServiceController() = ServiceController.GetServices(".")
            Dim Counter As Integer

            For Counter = 0 To Services.Length - 1
                If Services(Counter).ServiceName = ServiceName Then
                    Return Services(Counter).Status
                End If
            Next
        Catch ex As Exception

        End Try

        Return ServiceProcess.ServiceControllerStatus.Stopped

    End Function


    ''' <summary>
    ''' Start and Stop only send the request without waiting, and any error is shown but not
    ''' rethrown, so the caller cannot tell it failed.
    ''' </summary>
    Private Sub Service_Start_Stop(ByVal ServiceName As String, ByVal Starten As Boolean)
        Try
            Dim Services As ServiceController() = ServiceController.GetServices(".")
            Dim Counter As Integer

            For Counter = 0 To Services.Length - 1
                If Services(Counter).ServiceName = ServiceName Then
                    If Starten Then
                        Services(Counter).Start()
                    Else
                        Services(Counter).Stop()
                    End If

                    Exit For
                End If
            Next

        Catch ex As Exception
            MsgBox(ex.ToString, MsgBoxStyle.OkOnly, "Hardlock-Treiber")

        End Try


    End Sub


End Class
