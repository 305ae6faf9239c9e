Public Class VTC_AlgorithmicOrderTests

  ' Joins the order to the host's stand-in as the start does: parameters, properties, start.
  Private Function Start(ByVal side As eOrderSide, ByVal action As String, ByVal useBase As Boolean, ByVal size As Integer, Optional ByVal threshold As Integer = 10, Optional ByVal type As eOrderType = eOrderType.otLimit) As VTC_AlgorithmicOrder
    Dim ao As New VTC_AlgorithmicOrder
    ao.Parameters = New AlgorithmicOrderParameters With {.InstrumentName = "ES-U1", .Side = side, .Type = type, .Price = 4500.25, .Quantity = 5}
    ' These values are typed, unlike the strings Program passes, and follow the slot order:
    ' threshold, action, use-base-quantity, replace size.
    Dim values() As Object = {threshold, action, useBase, size}
    For i = 0 To 3
      ao.Properties(i).Value = values(i)
    Next
    ao.AlgorithmicOrderPropertiesDefined()
    ao.StartExecution()
    Return ao
  End Function

  ' Leaves one quote on the order's side of the book and raises InstrumentDOMChanged.
  Private Sub Book(ByVal ao As VTC_AlgorithmicOrder, ByVal volume As Integer, Optional ByVal price As Double = 4500.25, Optional ByVal valid As Boolean = True)
    Dim instrument = ao.GetInstrumentByName("ES-U1")
    Dim quotes = If(ao.Parameters.Side = eOrderSide.osdBuy, instrument.DOMBids, instrument.DOMAsks)
    quotes.Clear()
    quotes.Add(New CQGQuote(price, volume) With {.IsValid = valid})
    ao.InstrumentDOMChanged(instrument, Nothing, Nothing)
  End Sub

  <Fact>
  Public Sub PropertiesShowNotApplicableSlots()
    ' Under Cancel both the base-quantity and size slots show N/A; Replace with the base quantity
    ' hides only the size, and Replace without it shows the size.
    Dim ao = Start(eOrderSide.osdBuy, "Cancel", True, 3)
    Assert.Equal("N/A N/A", CStr(ao.Properties(2).Value & " " & ao.Properties(3).Value))
    ao = Start(eOrderSide.osdBuy, "Replace", True, 3)
    Assert.Equal("True N/A", CStr(ao.Properties(2).Value & " " & ao.Properties(3).Value))
    ao = Start(eOrderSide.osdBuy, "Replace", False, 3)
    Assert.Equal("False 3", CStr(ao.Properties(2).Value & " " & ao.Properties(3).Value))
  End Sub

  <Fact>
  Public Sub StartPlacesOneGoodTillCanceledLimitOrder()
    Dim ao = Start(eOrderSide.osdSell, "Cancel", False, 0)
    ao.CEL.NewInstrument("ES-U1")
    Dim order = Assert.Single(ao.Orders)
    Assert.Equal(eOrderType.otLimit, order.Type)
    Assert.Equal(eOrderDuration.odGoodTillCanceled, order.Duration)
    Assert.Equal("osdSell 5 4500.25", order.Side.ToString() & " " & order.Quantity & " " & order.Price)
  End Sub

  <Fact>
  Public Sub VolumeBelowThresholdCancels()
    Dim ao = Start(eOrderSide.osdBuy, "Cancel", False, 0)
    ' With threshold 10, volumes 12 and 10 leave the order working and 9 cancels it, so only a
    ' volume strictly below the threshold triggers.
    Book(ao, 12)
    Book(ao, 10)
    Assert.False(ao.Orders(0).IsFinal)
    Book(ao, 9)
    Assert.Equal(eOrderStatus.osCanceled, Assert.Single(ao.Orders).GWStatus)
    Assert.True(ao.IsFinal)
  End Sub

  <Fact>
  Public Sub ReplacePlacesTheOppositeSide()
    Dim ao = Start(eOrderSide.osdBuy, "Replace", False, 2)
    ' Volume 7 is below 10, so the buy is canceled and a sell of the replace size 2 is placed; the
    ' second case shows base quantity 5 used when the size is 0.
    Book(ao, 7)
    Assert.Equal({eOrderStatus.osCanceled, eOrderStatus.osInOrderBook}, ao.Orders.Select(Function(o) o.GWStatus))
    Assert.Equal("osdSell 2", ao.Orders(1).Side.ToString() & " " & ao.Orders(1).Quantity)
    ao = Start(eOrderSide.osdSell, "Replace", True, 0)
    Book(ao, 7)
    Assert.Equal("osdBuy 5", ao.Orders(1).Side.ToString() & " " & ao.Orders(1).Quantity)
    Assert.True(ao.IsFinal)
  End Sub

  <Fact>
  Public Sub OrderChangedStopsOnFillAndCancelsOnThinBook()
    Dim ao = Start(eOrderSide.osdBuy, "Replace", False, 2)
    ' A partial fill of 1 of 5 ends the algorithmic order but leaves the order itself working.
    ao.Orders(0).FilledQuantity = 1
    ao.OrderChanged(eChangeType.ctChanged, ao.Orders(0), Nothing, Nothing, Nothing)
    Assert.True(ao.IsFinal)
    Assert.False(Assert.Single(ao.Orders).IsFinal)
    ao = Start(eOrderSide.osdBuy, "Cancel", False, 0)
    ' The thin bid is added without raising InstrumentDOMChanged, so only OrderChanged can act on
    ' it.
    ao.GetInstrumentByName("ES-U1").DOMBids.Add(New CQGQuote(4500.25, 1))
    ao.OrderChanged(eChangeType.ctChanged, ao.Orders(0), Nothing, Nothing, Nothing)
    Assert.True(ao.Orders(0).IsFinal)
    Assert.True(ao.IsFinal)
  End Sub

  <Fact>
  Public Sub RefusedSettingsPlaceNothingAndStop()
    ' A market order, and Replace with neither a size nor the base quantity, are both refused
    ' before anything is placed.
    Dim ao = Start(eOrderSide.osdBuy, "Cancel", False, 0, type:=eOrderType.otMarket)
    Assert.Empty(ao.Orders)
    Assert.True(ao.IsFinal)
    ao = Start(eOrderSide.osdBuy, "Replace", False, 0)
    Assert.Empty(ao.Orders)
    Assert.True(ao.IsFinal)
  End Sub

  <Fact>
  Public Sub TriggerBranches()
    ' No quote at the price: the nearest one stands at another price, which counts while the
    ' threshold is above zero.
    Dim ao = Start(eOrderSide.osdBuy, "Cancel", False, 0)
    Book(ao, 50, 4500.5)
    Assert.True(ao.IsFinal)
    ao = Start(eOrderSide.osdBuy, "Cancel", False, 0, threshold:=0)
    Book(ao, 50, 4500.5)
    Assert.False(ao.IsFinal)
    ao = Start(eOrderSide.osdBuy, "Cancel", False, 0)
    ' An invalid quote ends the order even with volume 50.
    Book(ao, 50, valid:=False)
    Assert.True(ao.IsFinal)
    ao = Start(eOrderSide.osdBuy, "Cancel", False, 0)
    ' With the order already canceled, a zero volume leaves the algorithmic order running.
    ao.Orders(0).GWStatus = eOrderStatus.osCanceled
    Book(ao, 0)
    Assert.False(ao.IsFinal)
  End Sub

End Class
