''' <summary>
''' Checks the transaction's setters: AlternateShipFromZipCode keeps five digits of a nine-digit or
''' ZIP+4 value, ignores Nothing and stores other text trimmed. Weights convert between pounds and
''' ounces; a negative pound weight is ignored and a negative ounce weight becomes 0.
''' </summary>
Public Class ShippingTransactionTests

    <Fact>
    Public Sub AlternateShipFromZipCodeKeepsFiveDigitsOfAZip()
        Dim Shipment As New USPSShippingTransaction

        Shipment.AlternateShipFromZipCode = "202600004"
        Assert.Equal("20260", Shipment.AlternateShipFromZipCode)
        Shipment.AlternateShipFromZipCode = "38119-5718"
        Assert.Equal("38119", Shipment.AlternateShipFromZipCode)
        Shipment.AlternateShipFromZipCode = Nothing
        Assert.Equal("38119", Shipment.AlternateShipFromZipCode)
        Shipment.AlternateShipFromZipCode = " 2026 "
        Assert.Equal("2026", Shipment.AlternateShipFromZipCode)
    End Sub

    <Fact>
    Public Sub WeightRules()
        Dim Shipment As New USPSShippingTransaction

        Shipment.WeightInPounds = 1.3D
        ' 1.3 pounds is 20.8 ounces, which is read back as 21.
        Assert.Equal(21, Shipment.WeightInOunces)
        Shipment.WeightInPounds = -1D
        Assert.Equal(21, Shipment.WeightInOunces)
        Shipment.WeightInOunces = 2
        ' 2 ounces is 0.125 pounds, which is read back as 0.12.
        Assert.Equal(0.12D, Shipment.WeightInPounds)
        Shipment.WeightInOunces = -1
        Assert.Equal(0, Shipment.WeightInOunces)
    End Sub

End Class
