Imports System.Globalization
Imports System.Threading

' The rules the screens rest on that run without a form.
Public Class RuleTests

    ''' <summary>
    ''' GetLocalizedString takes the German text first and the English text second, and returns the
    ''' one for the current UI culture. The culture is thread-wide, so Finally restores it for the
    ''' tests that follow.
    ''' </summary>
    <Fact>
    Public Sub LocalizedStringFollowsTheUiCulture()
        Dim before As CultureInfo = Thread.CurrentThread.CurrentUICulture
        Try
            Thread.CurrentThread.CurrentUICulture = New CultureInfo("de-DE")
            Assert.Equal("Suche", GetLocalizedString("Suche", "Search"))
            Thread.CurrentThread.CurrentUICulture = New CultureInfo("en-GB")
            Assert.Equal("Search", GetLocalizedString("Suche", "Search"))
        Finally
            Thread.CurrentThread.CurrentUICulture = before
        End Try
    End Sub

    ''' <summary>
    ''' A literal address comes back unchanged, localhost becomes the loopback address and an empty
    ''' string passes through. A failed name lookup lets its SocketException escape.
    ''' </summary>
    <Fact>
    Public Sub AddressResolveTakesAddressesNamesAndEmptyFields()
        Assert.Equal("192.0.2.7", AddressResolve("192.0.2.7"))
        Assert.Equal("127.0.0.1", AddressResolve("localhost"))
        Assert.Equal("", AddressResolve(""))
        Assert.ThrowsAny(Of System.Net.Sockets.SocketException)(Function() AddressResolve("no-such-host.invalid"))
    End Sub

    ''' <summary>
    ''' ToString joins Name and Bezeichnung in upper case, so Like can match an upper-cased search
    ''' word. Zeile1 keeps the original case.
    ''' </summary>
    <Fact>
    Public Sub ArticleSearchTextAndKeyRows()
        Dim ma As New Magnetartikel With {.Name = "W12", .Bezeichnung = "Yard exit", .Digitalsystem = "DCC", .Adresse = "34"}
        Assert.Equal("W12 YARD EXIT", ma.ToString)
        Assert.True(ma.ToString Like "* " & UCase("yard") & "*")
        Assert.Equal("W12 Yard exit", ma.Zeile1)
        Assert.Equal("DCC 34", ma.Zeile2)
    End Sub

End Class
