Imports System.IO

Public Class ShapeMapEditorTests

    <Fact>
    Public Sub Explore()
        Using host As New TestHost
            Dim log As New List(Of String)
            Dim done = False
            Dim t As New Timer With {.Interval = 20}
            AddHandler t.Tick, Sub()
                                   Dim f = TestHost.OpenForms(Of EditShapeMapForm)().FirstOrDefault()
                                   If f Is Nothing OrElse Not f.Visible Then Return
                                   t.Stop()
                                   log.Add("apps: " & String.Join("|", f.cmbApp.Items.Cast(Of Object)))
                                   log.Add("rows: " & f.lvShapeMap.Items.Count)
                                   log.Add("stencils: " & String.Join("|", f.lvStencil.Items.Cast(Of ListViewItem).Select(Function(i) i.Text & "/" & i.SubItems(1).Text)))
                                   log.Add("shapes: " & String.Join("|", f.lvShape.Items.Cast(Of ListViewItem).Select(Function(i) i.Text)))
                                   f.btnCancel.PerformClick()
                                   done = True
                               End Sub
            t.Start()
            host.App.QueueMarkerEvent("/sid=Solrivel.FlowchartConverter /cmd=EditShapeMap")
            TestHost.PumpUntil(Function() done)
            t.Dispose()
            File.WriteAllLines("/tmp/H-explore.txt", log)
            Assert.True(done)
        End Using
    End Sub

End Class
