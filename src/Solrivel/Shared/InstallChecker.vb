Namespace Solrivel.Shared
    ''' <summary>
    ''' Static probes that report whether particular office programs are present, either by checking
    ''' for a file or by reading values under HKEY_LOCAL_MACHINE. Every probe swallows all
    ''' exceptions and reports absence (False or Nothing) instead of throwing.
    ''' </summary>
    Friend Class InstallChecker

        ''' <summary>
        ''' Checks only whether Moc.exe exists in the Office12 folder under Program Files; the
        ''' registry is not consulted. Environment.SpecialFolder.ProgramFiles resolves according to
        ''' the running process's bitness, so a 32-bit process on 64-bit Windows looks in the x86
        ''' Program Files folder.
        ''' </summary>
        Public Shared Function Office2007CompatibilityPack_IsInstalled() As Boolean
            Try

                Dim path = System.IO.Path.Combine( _
                    System.Environment.GetFolderPath(Environment.SpecialFolder.ProgramFiles), _
                    "Microsoft Office\Office12\Moc.exe")

                Return System.IO.File.Exists(path)

            Catch
            End Try

            ' Reached when GetFolderPath or Combine throws. File.Exists itself returns False
            ' rather than throwing when a path is malformed or access is denied.
            Return False

        End Function

        ''' <summary>
        ''' Returns True when a Path value exists under the Excel InstallRoot key for 11.0. The
        ''' value's content is never inspected, so even an empty string counts as installed.
        ''' </summary>
        Public Shared Function Excel11_IsInstalled() As Boolean
            Try
                ' Declared outside the inner Try so that its Finally can close whatever was
                ' opened.
                Dim key As Microsoft.Win32.RegistryKey = Nothing

                Try
                    ' OpenSubKey opens the key read-only and returns Nothing when the key is
                    ' absent, which leads straight to False.
                    key = Microsoft.Win32.Registry.LocalMachine.OpenSubKey("SOFTWARE\\Microsoft\\Office\\11.0\\Excel\\InstallRoot")

                    If key IsNot Nothing Then
                        ' GetValue returns Nothing when no value with that name exists under the
                        ' key.
                        Dim value As Object = key.GetValue("Path")

                        If value IsNot Nothing Then
                            Return True
                        End If
                    End If
                Finally
                    ' This Finally also runs on the early Return True, so the registry handle is
                    ' released whichever way the inner block exits.
                    If key IsNot Nothing Then
                        key.Close()
                    End If
                End Try

            Catch
            End Try

            ' Covers a missing key, a missing value, and any exception from registry access (such
            ' as a SecurityException), which the outer Catch discards.
            Return False

        End Function

        ''' <summary>
        ''' Same probe as Excel11_IsInstalled but against the 12.0 key. The Excel, Word and
        ''' PowerPoint probes differ only in the version and program segments of the key path.
        ''' </summary>
        Public Shared Function Excel12_IsInstalled() As Boolean
            Try
                Dim key As Microsoft.Win32.RegistryKey = Nothing

                Try
                    key = Microsoft.Win32.Registry.LocalMachine.OpenSubKey("SOFTWARE\\Microsoft\\Office\\12.0\\Excel\\InstallRoot")

                    If key IsNot Nothing Then
                        Dim value As Object = key.GetValue("Path")

                        If value IsNot Nothing Then
                            Return True
                        End If
                    End If
                Finally
                    If key IsNot Nothing Then
                        key.Close()
                    End If
                End Try

            Catch
            End Try

            Return False

        End Function

        ''' <summary>
        ''' Excel probe for 14.0. Each probe runs independently, so several versions can report True
        ''' on the same machine.
        ''' </summary>
        Public Shared Function Excel14_IsInstalled() As Boolean
            Try
                Dim key As Microsoft.Win32.RegistryKey = Nothing

                Try
                    key = Microsoft.Win32.Registry.LocalMachine.OpenSubKey("SOFTWARE\\Microsoft\\Office\\14.0\\Excel\\InstallRoot")

                    If key IsNot Nothing Then
                        Dim value As Object = key.GetValue("Path")

                        If value IsNot Nothing Then
                            Return True
                        End If
                    End If
                Finally
                    If key IsNot Nothing Then
                        key.Close()
                    End If
                End Try

            Catch
            End Try

            Return False

        End Function

        ''' <summary>
        ''' Excel probe for 15.0. Only per-machine registration under HKEY_LOCAL_MACHINE is seen;
        ''' HKEY_CURRENT_USER is never consulted.
        ''' </summary>
        Public Shared Function Excel15_IsInstalled() As Boolean
            Try
                Dim key As Microsoft.Win32.RegistryKey = Nothing

                Try
                    key = Microsoft.Win32.Registry.LocalMachine.OpenSubKey("SOFTWARE\\Microsoft\\Office\\15.0\\Excel\\InstallRoot")

                    If key IsNot Nothing Then
                        Dim value As Object = key.GetValue("Path")

                        If value IsNot Nothing Then
                            Return True
                        End If
                    End If
                Finally
                    If key IsNot Nothing Then
                        key.Close()
                    End If
                End Try

            Catch
            End Try

            Return False

        End Function

        ''' <summary>
        ''' Word probe for 11.0, using the same InstallRoot key and Path value test as the Excel
        ''' probes.
        ''' </summary>
        Public Shared Function Word11_IsInstalled() As Boolean
            Try
                Dim key As Microsoft.Win32.RegistryKey = Nothing

                Try
                    key = Microsoft.Win32.Registry.LocalMachine.OpenSubKey("SOFTWARE\\Microsoft\\Office\\11.0\\Word\\InstallRoot")

                    If key IsNot Nothing Then
                        Dim value As Object = key.GetValue("Path")

                        If value IsNot Nothing Then
                            Return True
                        End If
                    End If
                Finally
                    If key IsNot Nothing Then
                        key.Close()
                    End If
                End Try

            Catch
            End Try

            Return False

        End Function

        ''' <summary>
        ''' Word probe for 12.0. A key that exists without a Path value still yields False.
        ''' </summary>
        Public Shared Function Word12_IsInstalled() As Boolean
            Try
                Dim key As Microsoft.Win32.RegistryKey = Nothing

                Try
                    key = Microsoft.Win32.Registry.LocalMachine.OpenSubKey("SOFTWARE\\Microsoft\\Office\\12.0\\Word\\InstallRoot")

                    If key IsNot Nothing Then
                        Dim value As Object = key.GetValue("Path")

                        If value IsNot Nothing Then
                            Return True
                        End If
                    End If
                Finally
                    If key IsNot Nothing Then
                        key.Close()
                    End If
                End Try

            Catch
            End Try

            Return False

        End Function

        ''' <summary>
        ''' Word probe for 14.0. Nothing is shared between calls; each call opens and closes its own
        ''' key.
        ''' </summary>
        Public Shared Function Word14_IsInstalled() As Boolean
            Try
                Dim key As Microsoft.Win32.RegistryKey = Nothing

                Try
                    key = Microsoft.Win32.Registry.LocalMachine.OpenSubKey("SOFTWARE\\Microsoft\\Office\\14.0\\Word\\InstallRoot")

                    If key IsNot Nothing Then
                        Dim value As Object = key.GetValue("Path")

                        If value IsNot Nothing Then
                            Return True
                        End If
                    End If
                Finally
                    If key IsNot Nothing Then
                        key.Close()
                    End If
                End Try

            Catch
            End Try

            Return False

        End Function

        ''' <summary>
        ''' Word probe for 15.0. Like every probe here, it reopens the registry on each call, so
        ''' results are never cached and always reflect the current registry.
        ''' </summary>
        Public Shared Function Word15_IsInstalled() As Boolean
            Try
                Dim key As Microsoft.Win32.RegistryKey = Nothing

                Try
                    key = Microsoft.Win32.Registry.LocalMachine.OpenSubKey("SOFTWARE\\Microsoft\\Office\\15.0\\Word\\InstallRoot")

                    If key IsNot Nothing Then
                        Dim value As Object = key.GetValue("Path")

                        If value IsNot Nothing Then
                            Return True
                        End If
                    End If
                Finally
                    If key IsNot Nothing Then
                        key.Close()
                    End If
                End Try

            Catch
            End Try

            Return False

        End Function

        ''' <summary>
        ''' PowerPoint probe for 11.0, checking InstallRoot\Path in the same way as the Word and
        ''' Excel probes.
        ''' </summary>
        Public Shared Function PowerPoint11_IsInstalled() As Boolean
            Try
                Dim key As Microsoft.Win32.RegistryKey = Nothing

                Try
                    key = Microsoft.Win32.Registry.LocalMachine.OpenSubKey("SOFTWARE\\Microsoft\\Office\\11.0\\PowerPoint\\InstallRoot")

                    If key IsNot Nothing Then
                        Dim value As Object = key.GetValue("Path")

                        If value IsNot Nothing Then
                            Return True
                        End If
                    End If
                Finally
                    If key IsNot Nothing Then
                        key.Close()
                    End If
                End Try

            Catch
            End Try

            Return False

        End Function

        ''' <summary>
        ''' PowerPoint probe for 12.0. An inaccessible key cannot be told apart from an absent one;
        ''' both give False.
        ''' </summary>
        Public Shared Function PowerPoint12_IsInstalled() As Boolean
            Try
                Dim key As Microsoft.Win32.RegistryKey = Nothing

                Try
                    key = Microsoft.Win32.Registry.LocalMachine.OpenSubKey("SOFTWARE\\Microsoft\\Office\\12.0\\PowerPoint\\InstallRoot")

                    If key IsNot Nothing Then
                        Dim value As Object = key.GetValue("Path")

                        If value IsNot Nothing Then
                            Return True
                        End If
                    End If
                Finally
                    If key IsNot Nothing Then
                        key.Close()
                    End If
                End Try

            Catch
            End Try

            Return False

        End Function

        ''' <summary>
        ''' PowerPoint probe for 14.0, using the same key layout and Path test.
        ''' </summary>
        Public Shared Function PowerPoint14_IsInstalled() As Boolean
            Try
                Dim key As Microsoft.Win32.RegistryKey = Nothing

                Try
                    key = Microsoft.Win32.Registry.LocalMachine.OpenSubKey("SOFTWARE\\Microsoft\\Office\\14.0\\PowerPoint\\InstallRoot")

                    If key IsNot Nothing Then
                        Dim value As Object = key.GetValue("Path")

                        If value IsNot Nothing Then
                            Return True
                        End If
                    End If
                Finally
                    If key IsNot Nothing Then
                        key.Close()
                    End If
                End Try

            Catch
            End Try

            Return False

        End Function

        ''' <summary>
        ''' PowerPoint probe for 15.0. True depends only on the Path value existing, not on the
        ''' folder it names being present on disk.
        ''' </summary>
        Public Shared Function PowerPoint15_IsInstalled() As Boolean
            Try
                Dim key As Microsoft.Win32.RegistryKey = Nothing

                Try
                    key = Microsoft.Win32.Registry.LocalMachine.OpenSubKey("SOFTWARE\\Microsoft\\Office\\15.0\\PowerPoint\\InstallRoot")

                    If key IsNot Nothing Then
                        Dim value As Object = key.GetValue("Path")

                        If value IsNot Nothing Then
                            Return True
                        End If
                    End If
                Finally
                    If key IsNot Nothing Then
                        key.Close()
                    End If
                End Try

            Catch
            End Try

            Return False

        End Function

        ''' <summary>
        ''' The Visio probes use a different test from the other programs. They look for a
        ''' CurrentlyRegisteredVersion value directly under the Visio key for that version, not for
        ''' an InstallRoot Path value.
        ''' </summary>
        Public Shared Function Visio11_IsInstalled() As Boolean
            Try
                Dim key As Microsoft.Win32.RegistryKey = Nothing

                Try
                    key = Microsoft.Win32.Registry.LocalMachine.OpenSubKey("SOFTWARE\\Microsoft\\Office\\11.0\\Visio")

                    If key IsNot Nothing Then
                        Dim value As Object = key.GetValue("CurrentlyRegisteredVersion")

                        If value IsNot Nothing Then
                            Return True
                        End If
                    End If
                Finally
                    If key IsNot Nothing Then
                        key.Close()
                    End If
                End Try

            Catch
            End Try

            Return False

        End Function

        ''' <summary>
        ''' Visio probe for 12.0. The CurrentlyRegisteredVersion value only has to exist; its
        ''' content is ignored.
        ''' </summary>
        Public Shared Function Visio12_IsInstalled() As Boolean
            Try
                Dim key As Microsoft.Win32.RegistryKey = Nothing

                Try
                    key = Microsoft.Win32.Registry.LocalMachine.OpenSubKey("SOFTWARE\\Microsoft\\Office\\12.0\\Visio")

                    If key IsNot Nothing Then
                        Dim value As Object = key.GetValue("CurrentlyRegisteredVersion")

                        If value IsNot Nothing Then
                            Return True
                        End If
                    End If
                Finally
                    If key IsNot Nothing Then
                        key.Close()
                    End If
                End Try

            Catch
            End Try

            Return False

        End Function

        ''' <summary>
        ''' Visio probe for 14.0, using the same CurrentlyRegisteredVersion test.
        ''' </summary>
        Public Shared Function Visio14_IsInstalled() As Boolean
            Try
                Dim key As Microsoft.Win32.RegistryKey = Nothing

                Try
                    key = Microsoft.Win32.Registry.LocalMachine.OpenSubKey("SOFTWARE\\Microsoft\\Office\\14.0\\Visio")

                    If key IsNot Nothing Then
                        Dim value As Object = key.GetValue("CurrentlyRegisteredVersion")

                        If value IsNot Nothing Then
                            Return True
                        End If
                    End If
                Finally
                    If key IsNot Nothing Then
                        key.Close()
                    End If
                End Try

            Catch
            End Try

            Return False

        End Function

        ''' <summary>
        ''' Visio probe for 15.0. Unlike Visio_CurrentVersionInstallPath, it reports whether one
        ''' specific version is present, not where the current one is installed.
        ''' </summary>
        Public Shared Function Visio15_IsInstalled() As Boolean
            Try
                Dim key As Microsoft.Win32.RegistryKey = Nothing

                Try
                    key = Microsoft.Win32.Registry.LocalMachine.OpenSubKey("SOFTWARE\\Microsoft\\Office\\15.0\\Visio")

                    If key IsNot Nothing Then
                        Dim value As Object = key.GetValue("CurrentlyRegisteredVersion")

                        If value IsNot Nothing Then
                            Return True
                        End If
                    End If
                Finally
                    If key IsNot Nothing Then
                        key.Close()
                    End If
                End Try

            Catch
            End Try

            Return False

        End Function

        ''' <summary>
        ''' Returns the Path value registered for visio.exe under App Paths. A key without a Path
        ''' value also gives Nothing, because CStr of Nothing is Nothing, while a non-string value
        ''' is converted to text by CStr.
        ''' </summary>
        Public Shared Function Visio_CurrentVersionInstallPath() As String
            Try
                Dim key As Microsoft.Win32.RegistryKey = Nothing

                Try
                    key = Microsoft.Win32.Registry.LocalMachine.OpenSubKey("SOFTWARE\\Microsoft\\Windows\\CurrentVersion\\App Paths\\visio.exe")

                    If key IsNot Nothing Then
                        Dim value = key.GetValue("Path")

                        ' Returning inside the Try still runs the Finally, so the key is closed
                        ' before the caller receives the string.
                        Return CStr(value)
                    End If
                Finally
                    If key IsNot Nothing Then
                        key.Close()
                    End If
                End Try

            Catch
            End Try

            ' Reached when the App Paths key is missing or when any registry call throws.
            Return Nothing

        End Function
    End Class
End Namespace
