''' <summary>
''' Tests the program's two shared database connections and its version check against a live server.
''' Each test drives module-level routines and reads shared fields, so the tests must run one at a
''' time, and changed fields are restored afterward.
''' </summary>
Public Class DatabaseTests
    <Fact>
    Sub BothConnectionsOpenAndClose()
        ConnectDatabase()
        ConnectDatabase2()
        Assert.Equal(ConnectionState.Open, conn.State)
        Assert.Equal(ConnectionState.Open, conn2.State)
        DisconnectDatabase()
        DisconnectDatabase2()
        Assert.Equal(ConnectionState.Closed, conn.State)
        Assert.Equal(ConnectionState.Closed, conn2.State)
    End Sub

    <Fact>
    Sub AnUnreachableServerLeavesTheConnectionsClosed()
        Dim server = serveur
        ' This address is expected to have no database server, so connecting should leave both
        ' connections closed instead of throwing.
        serveur = "127.0.0.2"
        DisconnectDatabase()
        Try
            ConnectDatabase()
            ConnectDatabase2()
            Assert.Equal(ConnectionState.Closed, conn.State)
            Assert.Equal(ConnectionState.Closed, conn2.State)
        Finally
            ' Restoring in Finally lets later tests reach the real server even when an assertion
            ' fails.
            serveur = server
        End Try
    End Sub

    <Fact>
    Sub VersionCheckKeepsTheVersionTheMessageNames()
        Sql("DELETE FROM messages")
        Sql("INSERT INTO messages (logiciel, message) VALUES ('PROBASE', @p0)", "version 3.12.4 disponible")
        verver()
        Assert.Equal("3.12.4", versite)
    End Sub

    <Fact>
    Sub VersionCheckRaisesWithoutAMessage()
        Sql("DELETE FROM messages")
        ' With the table emptied, verver has no message to read and must throw.
        Assert.ThrowsAny(Of Exception)(AddressOf verver)
    End Sub
End Class
