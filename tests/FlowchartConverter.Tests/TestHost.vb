Imports Visio = Microsoft.Office.Interop.Visio

<Assembly: CollectionBehavior(DisableTestParallelization:=True)>

''' <summary>
''' Does Visio's part for the tests, as VisioHost does: installs the stand-ins, opens a drawing,
''' connects the add-in and pumps the message loop.
''' </summary>
Friend Class TestHost
    Implements IDisposable

    Public ReadOnly App As Visio.Application
    Public ReadOnly Addin As New Connect
    Public ReadOnly Window As New Form

    Public Sub New()
        HostStandIns.StandInInstallation.Install()
        App = New Visio.Application
        App.WindowHandle32 = CInt(Window.Handle)
        App.Documents.Add("")
        Addin.OnConnection(App, Extensibility.ext_ConnectMode.ext_cm_Startup, Nothing, Nothing)
        Addin.OnStartupComplete(Nothing)
    End Sub

    ''' <summary>Pumps the message loop until the condition holds or two seconds pass.</summary>
    Public Shared Function PumpUntil(condition As Func(Of Boolean)) As Boolean
        Dim until = Date.Now.AddSeconds(2)
        Do Until condition() OrElse Date.Now > until
            Application.DoEvents()
            Threading.Thread.Sleep(5)
        Loop
        Return condition()
    End Function

    ''' <summary>The open forms of type T.</summary>
    Public Shared Function OpenForms(Of T As Form)() As List(Of T)
        Return Application.OpenForms.OfType(Of T).ToList()
    End Function

    ''' <summary>
    ''' Runs the action while a timer answers the first modal box that opens with the given button
    ''' and returns "caption: message" (Nothing when none opened).
    ''' </summary>
    Public Shared Function AnswerModal(action As Action, Optional answer As DialogResult = DialogResult.OK) As String
        Dim seen As String = Nothing
        Dim before = Application.OpenForms.Cast(Of Form).ToList()
        Dim timer As New Timer With {.Interval = 50}
        AddHandler timer.Tick, Sub()
                                   For Each f As Form In Application.OpenForms.Cast(Of Form).ToList()
                                       If f.Modal AndAlso Not before.Contains(f) Then
                                           timer.Stop()
                                           ' Mono's message box draws its text from a private field.
                                           Dim message = f.GetType().GetField("msgbox_text", Reflection.BindingFlags.NonPublic Or Reflection.BindingFlags.Instance)
                                           seen = f.Text & ": " & If(message IsNot Nothing, message.GetValue(f), String.Join(" ", f.Controls.Cast(Of Control).Select(Function(c) c.Text)))
                                           f.DialogResult = answer
                                           Return
                                       End If
                                   Next
                               End Sub
        timer.Start()
        Try
            action()
            PumpUntil(Function() seen IsNot Nothing)
        Finally
            timer.Dispose()
        End Try
        Return seen
    End Function

    Public Sub Dispose() Implements IDisposable.Dispose
        For Each f As Form In Application.OpenForms.Cast(Of Form).ToList()
            If f IsNot Window Then f.Close()
        Next
        Addin.OnDisconnection(Extensibility.ext_DisconnectMode.ext_dm_HostShutdown, Nothing)
        Window.Dispose()
    End Sub
End Class
