''' <summary>
''' These tests cover how tickets are checked: the clsToken format and token rules, web validation
''' through clsFreeNorvaFen, and the ticket dialog shown at start or from the Renew Ticket menu
''' item. clsFreeNorvaFen.Ticket and ProxyServer are shared class members, so each test sets them
''' inside a SavedSettings scope before calling TicketWebValidate or opening the dialog. ProxyServer
''' points either at a local StubServer, whose recorded requests show whether validation went out
''' over the web, or at a FreePort port. Requests can arrive after a call returns, so the tests poll
''' with WaitUntil before reading them.
''' </summary>
Public Class TicketTests

    <Fact>
    Sub WebValidationIsRefusedThroughTheStandIn()
        Using settings As New SavedSettings(), server As New StubServer()
            clsFreeNorvaFen.ProxyServer = "127.0.0.1:" & server.Port
            ' A malformed ticket gives "Invalid" without any request reaching the server.
            clsFreeNorvaFen.Ticket = "1234-5678-9ABC-DEF"
            Assert.Equal("Invalid", clsFreeNorvaFen.TicketWebValidate())
            Assert.Empty(server.Requests)
            ' A generated ticket passes the local format check, so a POST goes out through the
            ' proxy; the server refuses it and the result is still "Invalid".
            clsFreeNorvaFen.Ticket = New clsToken().GenerateTicket()
            Assert.Equal("Invalid", clsFreeNorvaFen.TicketWebValidate())
            WaitUntil(Function() server.Requests.Count > 0, 10)
            Assert.Equal({"POST http://www.ticket-service.example/wsTicket.asmx ValidateTicket refused"}, server.Requests)
            ' With the proxy on a FreePort port, the text returned contains "refused" in any
            ' letter case instead of "Invalid".
            clsFreeNorvaFen.ProxyServer = "127.0.0.1:" & FreePort()
            Assert.Contains("refused", clsFreeNorvaFen.TicketWebValidate(), StringComparison.OrdinalIgnoreCase)
        End Using
    End Sub

    <Fact>
    Sub TicketFormAndTokenRules()
        Dim token As New clsToken
        Dim ticket = token.GenerateTicket()
        ' The last character is chosen to differ from the ticket's own final character; a ticket
        ' ending in "1" gets "2", and any other gets "1".
        Dim last = If(ticket.EndsWith("1"), "2", "1")
        Assert.True(token.ValidateTicket(ticket))
        Assert.False(token.ValidateTicket(ticket & "1"))
        Assert.False(token.ValidateTicket("0" & ticket.Substring(1)))
        ' The length stays the same, but ticket(5) moves to index 4 and "-" to index 5, so a shift
        ' in the character layout must be rejected.
        Assert.False(token.ValidateTicket(ticket.Substring(0, 4) & ticket(5) & "-" & ticket.Substring(6)))
        ' This keeps the first 18 characters and replaces the rest with one different character,
        ' so the final character is checked against the others.
        Assert.False(token.ValidateTicket(ticket.Substring(0, 18) & last))

        Dim key = token.EncodeAppIDKey("YOUR_APP_ID")
        ' Decoding gives back the app id with Environment.MachineName appended, so a key is bound
        ' to the machine that encoded it.
        Assert.Equal("YOUR_APP_ID" & Environment.MachineName, token.DecodeAppIDKey(key))
        Dim sync = token.GenerateSyncID()
        ' GetToken is deterministic for the same ticket, key and sync id, and a fresh sync id from
        ' GenerateSyncID changes the result.
        Assert.Equal(token.GetToken(ticket, key, sync), token.GetToken(ticket, key, sync))
        Assert.NotEqual(token.GetToken(ticket, key, sync), token.GetToken(ticket, key, token.GenerateSyncID()))
    End Sub

    <Fact>
    Sub StartCheckDialogRefusesTicketsAndQuitEndsTheProgram()
        Using settings As New SavedSettings("Ticket", "ProxyServer"), server As New StubServer()
            Dim standIn = "127.0.0.1:" & server.Port, nowhere = "127.0.0.1:" & FreePort()
            RunBehindTicketCheck(
                Sub(main, dialog)
                    Assert.False(main.Visible)
                    Assert.Equal("Tiket sudah kadaluwarsa, silahkan masukkan nomor tiket yang baru:", dialog.LbMessage.Text)
                    Dim ok =
                        Sub(ticket As String, proxy As String, message As String)
                            Messages.Clear()
                            dialog.TbTiket.Text = ticket
                            dialog.TbProxy.Text = proxy
                            Click(dialog.BtOK)
                            Assert.Equal({message}, Messages)
                            Assert.True(dialog.TbTiket.Enabled AndAlso dialog.TbProxy.Enabled AndAlso dialog.BtOK.Enabled)
                            Assert.Equal({ticket, proxy}, {clsFreeNorvaFen.Ticket, clsFreeNorvaFen.ProxyServer})
                        End Sub
                    Dim wellFormed = New clsToken().GenerateTicket()
                    ' A well-formed ticket refused by the server gets the same message as the
                    ' malformed one.
                    ok(wellFormed, standIn, "Nomor Tiket yang Anda masukkan tidak valid.")
                    ok("NOT-A-TICKET", standIn, "Nomor Tiket yang Anda masukkan tidak valid.")
                    clsFreeNorvaFen.Ticket = wellFormed
                    clsFreeNorvaFen.ProxyServer = nowhere
                    ' The expected message is whatever TicketWebValidate returns with the same
                    ' settings, so the dialog shows the web-validation result as it is.
                    ok(wellFormed, nowhere, clsFreeNorvaFen.TicketWebValidate())
                    WaitUntil(Function() server.Requests.Count > 0, 10)
                    ' Of the three OK clicks, only the well-formed ticket sent through standIn
                    ' reached the server. The malformed ticket stopped before any request, and the
                    ' third click went to nowhere.
                    Assert.Single(server.Requests)

                    Messages.Clear()
                    ' Answering No to the exit question leaves the dialog open, while Yes disposes
                    ' it; each Cancel click asks the question once.
                    Answer = DialogResult.No
                    Click(dialog.BtCancel)
                    Assert.True(dialog.Visible)
                    Answer = DialogResult.Yes
                    Click(dialog.BtCancel)
                    Assert.Equal({"Anda yakin akan keluar?", "Anda yakin akan keluar?"}, Messages)
                    Assert.True(dialog.IsDisposed)
                End Sub)
        End Using
    End Sub

    <Fact>
    Sub RenewTicketAsksForTheStoredTicket()
        Using settings As New SavedSettings()
            clsFreeNorvaFen.Ticket = "NOT-A-TICKET"
            clsFreeNorvaFen.ProxyServer = "127.0.0.1:" & FreePort()
            RunBehindTicketCheck(
                Sub(main, dialog)
                    ' Renew Ticket shows a different prompt than the start-up check, filled in
                    ' with the stored ticket and proxy even when the ticket is malformed.
                    Assert.Equal("Silahkan masukkan nomor tiket Anda:", dialog.LbMessage.Text)
                    Assert.Equal("NOT-A-TICKET", dialog.TbTiket.Text)
                    Assert.Equal(clsFreeNorvaFen.ProxyServer, dialog.TbProxy.Text)
                End Sub, refused:=Sub(main) main.RenewTicketToolStripMenuItem.PerformClick())
        End Using
    End Sub

End Class
