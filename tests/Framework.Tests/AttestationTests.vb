Imports System.Threading
Imports AttestationService
Imports Jalnorex.Pap05.Framework.UI
Imports Jalnorex.Pap05.Framework.UI.Tnes.WebService.Attestation

Public Class AttestationTests
    Implements IDisposable

    ''' <summary>
    ''' xUnit builds a new instance for each test, so each test gets its own server and client.
    ''' </summary>
    Private ReadOnly server As AttestationServer
    Private ReadOnly client As New attestation()

    Public Sub New()
        ' Port 0 makes the OS pick a free loopback port; the probe is stopped at once so that the
        ' server can bind that port.
        Dim probe As New Net.Sockets.TcpListener(Net.IPAddress.Loopback, 0)
        probe.Start()
        Dim port = CType(probe.LocalEndpoint, Net.IPEndPoint).Port
        probe.Stop()
        server = New AttestationServer(port)
        ' The client is pointed at the local server, so no call goes to the proxy's own default
        ' address.
        client.Url = server.Url
    End Sub

    Public Sub Dispose() Implements IDisposable.Dispose
        client.Dispose()
        server.Dispose()
    End Sub

    <Fact>
    Public Sub KeysAreIssuedAndChecked_Directly_ThroughBeginEnd_AndThroughAsyncEvents()
        ' The same two operations are checked three ways: as blocking calls, as a Begin/End pair,
        ' and through the Async methods with their Completed events.
        Dim key = client.getAttestationKey("member1", "secret").AttestationKey
        Assert.False(String.IsNullOrEmpty(key))
        Assert.Equal("true", client.checkAttestationKey(key))
        Assert.Equal("false", client.checkAttestationKey(key & "x"))
        ' A missing password still returns a result and reports it in ErrorCode ("01"); a missing
        ' member ID returns no key.
        Assert.Equal("01", client.getAttestationKey("member1", "").ErrorCode)
        Assert.Null(client.getAttestationKey("", "secret").AttestationKey)

        Dim key2 = client.EndgetAttestationKey(client.BegingetAttestationKey("member2", "pw", Nothing, Nothing)).AttestationKey
        Assert.Equal("true", client.EndcheckAttestationKey(client.BegincheckAttestationKey(key2, Nothing, Nothing)))

        Dim done As New ManualResetEvent(False)
        Dim got As getAttestationKeyCompletedEventArgs = Nothing
        Dim checked As checkAttestationKeyCompletedEventArgs = Nothing
        ' The get handler starts the check, so the calls are chained: get completes, then check
        ' runs, and only the check handler sets done.
        AddHandler client.getAttestationKeyCompleted, Sub(s, e)
                                                          got = e
                                                          client.checkAttestationKeyAsync(e.Result.AttestationKey, "check")
                                                      End Sub
        AddHandler client.checkAttestationKeyCompleted, Sub(s, e)
                                                            checked = e
                                                            done.Set()
                                                        End Sub
        client.getAttestationKeyAsync("member3", "pw", "get")
        ' WaitOne is bounded at 10 seconds, so a call that never completes fails the test instead
        ' of hanging it.
        Assert.True(done.WaitOne(10000))
        Assert.Equal("get", got.UserState)
        Assert.Equal("check", checked.UserState)
        Assert.Equal("true", checked.Result)
    End Sub

    <Fact>
    Public Sub CancelAsync_EndsTheCallAsCancelled()
        ' The server holds each reply for 2 seconds, so the call is still pending when CancelAsync
        ' runs with the same user state.
        server.DelayMilliseconds = 2000
        Dim done As New ManualResetEvent(False)
        Dim got As getAttestationKeyCompletedEventArgs = Nothing
        AddHandler client.getAttestationKeyCompleted, Sub(s, e)
                                                          got = e
                                                          done.Set()
                                                      End Sub
        client.getAttestationKeyAsync("member1", "pw", "state")
        client.CancelAsync("state")
        Assert.True(done.WaitOne(10000))
        Assert.True(got.Cancelled)
        ' On a cancelled call the completed event still fires, but reading Result throws
        ' InvalidOperationException, as AsyncCompletedEventArgs does for any cancelled operation.
        Assert.Throws(Of InvalidOperationException)(Function() got.Result)
    End Sub

    <Fact>
    Public Sub UseDefaultCredentials_SetByTheCaller_SurvivesUrlChanges()
        ' A client that has not been touched by the constructor starts with UseDefaultCredentials
        ' off.
        Using fresh As New attestation()
            Assert.False(fresh.UseDefaultCredentials)
            fresh.Url = "http://localhost:8080/attestation.asmx"
            Assert.False(fresh.UseDefaultCredentials)
            fresh.UseDefaultCredentials = True
            ' After the caller turns UseDefaultCredentials on, changing Url must not reset it.
            fresh.Url = server.Url
            Assert.True(fresh.UseDefaultCredentials)
        End Using
    End Sub

    <Fact>
    Public Sub YurikagoPolicy_AcceptsOnlyProblemCodeZero()
        Dim policy As New YurikagoPolicy()
        ' The policy accepts problem code 0 and refuses a non-zero code such as the one on the
        ' next line.
        Assert.True(policy.CheckValidationResult(Nothing, Nothing, Nothing, 0))
        Assert.False(policy.CheckValidationResult(Nothing, Nothing, Nothing, &H800B0109))
    End Sub

End Class
