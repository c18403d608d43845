Namespace Tnes.WebService.Attestation

    ''' <summary>
    ''' Handler type for the getAttestationKey completion event, taking the sender and a
    ''' getAttestationKeyCompletedEventArgs.
    ''' </summary>
    Public Delegate Sub getAttestationKeyCompletedEventHandler(ByVal sender As Object, ByVal e As getAttestationKeyCompletedEventArgs)

    ''' <summary>
    ''' Same shape for checkAttestationKey.
    ''' </summary>
    Public Delegate Sub checkAttestationKeyCompletedEventHandler(ByVal sender As Object, ByVal e As checkAttestationKeyCompletedEventArgs)

End Namespace
