Imports Dramevio

' Job 1: the main window starts as the program starts it and loads the saved server list.
Public Class StartTests

    <Fact>
    Public Sub MainWindowLoadsTheSavedServerList()
        Dim saved As New TreeView
        ' A root node, then one server node carrying the version and connection fields that must
        ' survive the round trip.
        Dim root As New zNode With {.Text = "SQL Servers", .Tag = "root", .ConnectionString = "--", .SQLServer = "--"}
        root.Nodes.Add(New zNode With {.Text = "SAVED1 (10.0.1600.22)", .Tag = "ss", .MajorVersion = 10,
                                       .ConnectionString = "Data Source=SAVED1;Initial Catalog=master", .SQLServer = "SAVED1"})
        saved.Nodes.Add(root)
        Dim path = Common.SrvConfigPath
        ' The tree is written the way the program stores it: flattened by
        ' SaveToHashTableTreeViewData, encrypted with the machine key, then saved as Unicode text
        ' at SrvConfigPath.
        IO.File.WriteAllText(path, safeNativeMethods.Encrypt(safeNativeMethods.KeyType.MachineKey,
                             TreeViewDataAccess.SaveToHashTableTreeViewData(saved)), Text.Encoding.Unicode)
        Try
            Using main = Support.OpenMain()
                Assert.Equal("Ready...", main.Panel0.Text)
                ' The first child of the first root is the saved server, rebuilt as a zNode with
                ' its fields.
                Dim server = CType(main.XTree.Nodes(0).Nodes(0), zNode)
                Assert.Equal("SAVED1 (10.0.1600.22)", server.Text)
                Assert.Equal(10, server.MajorVersion)
                Assert.Equal("SAVED1", server.SQLServer)
                main.Close()
            End Using
        Finally
            Support.StopAnswering()
            IO.File.Delete(path)
        End Try
    End Sub

    <Fact>
    Public Sub WithNoDataFolderTheUserIsNew()
        Dim c7f = IO.Path.Combine(Application.StartupPath, "c7f")
        ' Moving c7f aside makes the program see no data folder; the Finally block moves it back
        ' so later tests find it.
        IO.Directory.Move(c7f, c7f & ".away")
        Try
            Using main As New frmMain
                Assert.True(CBool(Support.Invoke(main, "isFirstTimeUser")))
            End Using
        Finally
            IO.Directory.Move(c7f & ".away", c7f)
        End Try
    End Sub
End Class
