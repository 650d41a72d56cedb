Imports DnsClient

''' <summary>
''' Mail exchanger look-up through the system's name servers, with the package DnsClient.
''' </summary>
Public Class DnsMx
    ''' <summary>
    ''' The domain's mail exchanger host names, lowest preference first; none when there are none.
    ''' </summary>
    Public Shared Function GetMXRecords(ByVal domain As String) As String()
        Dim lookup As New LookupClient()
        Dim answer As IDnsQueryResponse = lookup.Query(domain, QueryType.MX)
        Return answer.Answers.MxRecords().OrderBy(Function(mx) mx.Preference).Select(Function(mx) mx.Exchange.Value.TrimEnd("."c)).ToArray()
    End Function
End Class
