Imports Landador.Controlli
Imports Landador.McLog

' Mono's WinForms driver deadlocks when forms are shown on parallel test threads: the tests run one at a time.
<Assembly: CollectionBehavior(DisableTestParallelization:=True)>

Public Class FormOpensTests

    ''' <summary>A form made of the shared controls and the grid shows and paints (needs a display: xvfb-run).</summary>
    <Fact>
    Public Sub AFormOfTheSharedControlsOpens()
        Using f As New Form With {.Size = New Size(600, 500)}
            Dim tc As New TabControlEx With {.Dock = DockStyle.Fill, .TabColorDarker = True}
            Dim tpLog As New TabPage("Log"), tpGrid As New TabPage("Grid")
            tc.TabPages.AddRange({tpGrid, tpLog})
            Dim logger As New LoggerControl With {.Dock = DockStyle.Fill}
            tpLog.Controls.Add(logger)
            Dim grid As New C1.Win.C1FlexGrid.C1FlexGrid With {.Dock = DockStyle.Fill, .AutoGenerateColumns = False}
            grid.ColumnInfo = "2,0,0,0,0,95,Columns:0{Width:120;Name:""Key"";Caption:""Nome"";}" & vbTab & "1{Name:""Value"";Caption:""Valore"";}" & vbTab
            grid.DataSource = New BindingSource With {.DataSource = New List(Of KeyValuePair(Of String, Integer)) From {New KeyValuePair(Of String, Integer)("uno", 1), New KeyValuePair(Of String, Integer)("due", 2)}}
            tpGrid.Controls.Add(grid)
            f.Controls.Add(tc)
            f.Controls.Add(New NavigationBar With {.Dock = DockStyle.Bottom})
            f.Controls.Add(New RegExTextBox2 With {.Dock = DockStyle.Top})
            Using log As New McLog.Log("prova", Nothing, logger)
                f.Show()
                log.WriteInfo("riga", True)
                tc.SelectedTab = tpLog
                Application.DoEvents()
                Assert.Equal("due", grid.GetDataDisplay(2, 0))
                Assert.True(f.Visible)
            End Using
            f.Close()
        End Using
    End Sub

End Class
