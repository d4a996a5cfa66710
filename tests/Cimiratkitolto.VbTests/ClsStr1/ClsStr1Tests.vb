Imports ClsStr1
Imports ClsStr1.POB

Public Class ClsStr1Tests

    <Fact>
    Public Sub POBCoder_String_RoundTrip_And_Malformed()
        ' Holds every escape the expected string pins: & becomes &1, ' becomes &2, <, = and >
        ' become =1 to =3, and the control characters 5 and 20 become !5 and !K.
        Dim sEredeti As String = "A&B'<=>" & Chr(5) & Chr(20)
        Dim sKodolt As String = clsPOBCoder.EncodeString(sEredeti)
        Assert.Equal("A&1B&2=1=2=3!5!K", sKodolt)
        Assert.Equal(sEredeti, clsPOBCoder.DecodeString(sKodolt))
        ' A trailing & with nothing after it, and an & followed by an unknown code, must both
        ' throw.
        Assert.Throws(Of Exception)(Function() clsPOBCoder.DecodeString("ab&"))
        Assert.Throws(Of Exception)(Function() clsPOBCoder.DecodeString("a&9b"))
    End Sub

    <Fact>
    Public Sub POBCoder_Date_And_Boolean()
        Assert.Equal("20240229", clsPOBCoder.EncodeDate(New Date(2024, 2, 29)))
        Assert.Equal(New Date(2024, 2, 29), clsPOBCoder.DecodeDate("20240229"))
        ' An empty string decodes to the zero Date rather than an error, while a seven-digit
        ' string is rejected.
        Assert.Equal(New Date(0), clsPOBCoder.DecodeDate(""))
        Assert.Throws(Of Exception)(Function() clsPOBCoder.DecodeDate("2024229"))
        Assert.True(clsPOBCoder.DecodeBoolean("True"))
        Assert.Throws(Of Exception)(Function() clsPOBCoder.DecodeBoolean("x"))
    End Sub

    <Fact>
    Public Sub Retrieve_Fills_From_Cache_Or_Refuses()
        ' Fresh collections replace the shared caches, so the test sees only what it adds. The
        ' stored key carries the same "#" prefix that Retrieve looks up.
        clsPOBGlobal.gsocolIranyitoszamok = New colBase()
        Dim oTar As New sclsIranyitoszam With {.sIrsz = "1011", .sHelyseg = "Budapest"}
        clsPOBGlobal.gsocolIranyitoszamok.Add(oTar, "#" & oTar.GetKey())
        Dim oKeres As New sclsIranyitoszam With {.sIrsz = "1011"}
        Assert.True(oKeres.Retrieve(False))
        Assert.Equal("Budapest", oKeres.sHelyseg)
        Assert.False(New sclsIranyitoszam With {.sIrsz = "9999"}.Retrieve(True))
        Assert.Throws(Of Exception)(Function() New sclsIranyitoszam With {.sIrsz = "9999"}.Retrieve(False))

        clsPOBGlobal.gsocolSzolgParam = New colBase()
        ' Its key is A_121_CSG##CDV_Ell; the empty group code leaves two adjacent separators.
        Dim oPar As New sclsSzolgParam With {.sSzolgId = "A_121_CSG", .sSzolgCsopKod = "", .sParNev = "CDV_Ell", .sParErtek = "1"}
        clsPOBGlobal.gsocolSzolgParam.Add(oPar, "#" & oPar.GetKey())
        Dim oParKeres As New sclsSzolgParam With {.sSzolgId = "A_121_CSG", .sSzolgCsopKod = "", .sParNev = "CDV_Ell"}
        Assert.True(oParKeres.Retrieve(True))
        Assert.Equal("1", oParKeres.sParErtek)
    End Sub
End Class
