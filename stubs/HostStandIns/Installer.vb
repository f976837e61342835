' Stand-in: writes the registry values a real Office 14.0 / Visio installation leaves, pointing at this library's folder.
Imports Microsoft.Win32

Public Module StandInInstallation

    ''' <summary>This library's folder, ending in a separator; its 1041 subfolder holds the stand-in stencils.</summary>
    Public ReadOnly Property Folder As String
        Get
            Return IO.Path.GetDirectoryName(GetType(StandInInstallation).Assembly.Location) & IO.Path.DirectorySeparatorChar
        End Get
    End Property

    ''' <summary>Writes the keys the add-in's install probes read (Registry.LocalMachine; under Mono a file tree) and the stencils' .vss twins.</summary>
    Public Sub Install()
        For Each app In New String() {"Excel", "Word", "PowerPoint"}
            Using key = Registry.LocalMachine.CreateSubKey("SOFTWARE\Microsoft\Office\14.0\" & app & "\InstallRoot")
                key.SetValue("Path", Folder)
            End Using
        Next
        Using key = Registry.LocalMachine.CreateSubKey("SOFTWARE\Microsoft\Office\14.0\Visio")
            key.SetValue("CurrentlyRegisteredVersion", "14.0")
        End Using
        Using key = Registry.LocalMachine.CreateSubKey("SOFTWARE\Microsoft\Windows\CurrentVersion\App Paths\visio.exe")
            key.SetValue("Path", Folder)
        End Using
        ' Where file names are case-sensitive, a "*.vss" scan would miss Visio's *.VSS names: give each a .vss twin.
        For Each vss In IO.Directory.GetFiles(Folder & "1041", "*.VSS")
            Dim twin = IO.Path.ChangeExtension(vss, ".vss")
            If Not IO.File.Exists(twin) OrElse IO.File.GetLastWriteTimeUtc(twin) < IO.File.GetLastWriteTimeUtc(vss) Then IO.File.Copy(vss, twin, True)
        Next
    End Sub

End Module
