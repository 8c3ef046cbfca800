''' <summary>
''' Checks the permit operations of the CPMSWSTest service through the shared CallMethod helper,
''' calling each operation under two method names. It covers lookups by permit number and by
''' registration, and renewals that must set a new expiry and record the payment. Throughout, a
''' response code of 000 marks success and 111 marks an unknown permit or registration.
''' </summary>
Public Class CPMSPermitTests

    Private Shared Function GetPermit(method As String, permitNumber As String) As XElement
        Return CallMethod("CPMSWSTest", method, Tempuri, $"<permitNumber>{permitNumber}</permitNumber><localeId>en</localeId>")
    End Function

    Private Shared Function GetPermitByReg(method As String, reg As String) As XElement
        Return CallMethod("CPMSWSTest", method, Tempuri, $"<reg>{reg}</reg><CountryID>44</CountryID><CategoryID>1</CategoryID><TypeID>2</TypeID><LocaleID>en</LocaleID>")
    End Function

    ''' <summary>
    ''' kiosk is raw XML appended after amount, and it is empty unless the caller passes extra
    ''' elements; the amount and payment date are the same for every renewal.
    ''' </summary>
    Private Shared Function RenewPermit(method As String, permitNumber As String, transactionID As String, Optional kiosk As String = "") As XElement
        Return CallMethod("CPMSWSTest", method, Tempuri, $"<permitNumber>{permitNumber}</permitNumber><paymentDate>2026-12-10T00:00:00</paymentDate>" &
                          $"<transactionID>{transactionID}</transactionID><amount>60.00</amount>{kiosk}")
    End Function

    <Fact>
    Public Sub GetPermitFindsThePermitByNumber()
        Dim permit = GetPermit("GetPermitTest", "PER001")
        Assert.Equal("000", Field(permit, "ResponseCode"))
        Assert.Equal({"PER001", "PE12RMT", "Resident", "2027-06-30T00:00:00", "Active"},
                     {Field(permit, "PermitNumber"), Field(permit, "Reg"), Field(permit, "PermitType"), Field(permit, "ExpiryDate"), Field(permit, "Status")})
        Assert.Equal("111", Field(GetPermit("GetPermitTest2", "NOPE"), "ResponseCode"))
    End Sub

    <Fact>
    Public Sub GetPermitByRegFindsTheVehiclesPermits()
        Dim permits = GetPermitByReg("GetPermitByRegTest", "PE12RMT")
        Assert.Equal("000", Field(permits, "ResponseCode"))
        Assert.Equal({"PER001", "PER003"}, Fields(permits, "PermitNumber"))
        Assert.Equal("111", Field(GetPermitByReg("GetPermitByRegTest2", "NOPE"), "ResponseCode"))
    End Sub

    <Fact>
    Public Sub RenewPermitExtendsFromExpiryOrFromPaymentOnceLapsed()
        Assert.Equal("2028-03-31T00:00:00", Field(RenewPermit("RenewPermitTest", "PER004", "T1"), "ExpiryDate"))
        ' PER002 has lapsed, so its new expiry falls six months after the payment date that
        ' RenewPermit sends, rather than after its old expiry.
        Assert.Equal("2027-06-10T00:00:00", Field(RenewPermit("RenewPermitTest", "PER002", "T2"), "ExpiryDate"))
        ' The transactionID is stored as the payment's ReceiptNumber, and the 60.00 sent is stored
        ' as its Amount.
        Assert.Equal(60D, Query(Of Decimal)("SELECT Amount FROM payment WHERE ReceiptNumber = @p0", "T2"))
        Assert.Equal("111", Field(RenewPermit("RenewPermitTest", "NOPE", "T4"), "ResponseCode"))
    End Sub

    <Fact>
    Public Sub RenewPermit2KeepsThePaymentIdentifierAndKiosk()
        Dim renewed = RenewPermit("RenewPermitTest2", "PER003", "T3", "<paymentIdentifier>card</paymentIdentifier><kioskID>KIOSK9</kioskID><kioskPayDateTime>2026-12-10 09:00</kioskPayDateTime>")
        Assert.Equal("2027-02-01T00:00:00", Field(renewed, "ExpiryDate"))
        ' CONCAT_WS joins the three stored columns with single spaces, so each one must come back
        ' exactly as it was sent.
        Assert.Equal("card KIOSK9 2026-12-10 09:00", Query(Of String)("SELECT CONCAT_WS(' ', PaymentIdentifier, KioskID, KioskPayDateTime) FROM payment WHERE ReceiptNumber = @p0", "T3"))
    End Sub

End Class
