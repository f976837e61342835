Imports System.IO
Imports System.Reflection

''' <summary>
''' Folders, error messages and the version, shared by the whole add-in.
''' </summary>
Friend Module _Shared
    ''' <summary>
    ''' The add-in's folder under the user's local application data, ending in a separator. It is
    ''' not created here.
    ''' </summary>
    Public Function GetLocalAppDataFolder() As String
        Dim folder As String = Path.Combine(Environment.GetFolderPath(Environment.SpecialFolder.LocalApplicationData), _
                                            Constants.LocalAppDataFolder.Replace("\"c, Path.DirectorySeparatorChar))
        Return folder & Path.DirectorySeparatorChar
    End Function

    ''' <summary>
    ''' fileName in the folder of this DLL; the folder alone, with no separator at the end, for "".
    ''' </summary>
    Public Function GetDLLPath(ByVal fileName As String) As String
        Return Path.Combine(Path.GetDirectoryName(Assembly.GetExecutingAssembly().Location), fileName)
    End Function

    ''' <summary>
    ''' The folder of the factory ShapeMap files (the DLL's folder), ending in a separator.
    ''' </summary>
    Public Function GetSystemFolderPath() As String
        Return GetDLLPath("") & Path.DirectorySeparatorChar
    End Function

    Public Sub ShowErrorMessage(ByVal ex As Exception)
        MessageBox.Show(ex.Message, My.Resources.Const_ProductName, MessageBoxButtons.OK, MessageBoxIcon.Error)
    End Sub

    ''' <summary>
    ''' This assembly's version, e.g. "1.0.0.0".
    ''' </summary>
    Public Function GetVersionInfo() As String
        Return Assembly.GetExecutingAssembly().GetName().Version.ToString()
    End Function
End Module
