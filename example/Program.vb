' The start: does the host's part for VTC_AlgorithmicOrder. Arguments: instrument side type price
' quantity threshold action use-base-quantity replace-size, then events: a volume or "fill".
Module Program
  Sub Main(ByVal args As String())
    Dim ao As New VTC_AlgorithmicOrder
    ao.Parameters.InstrumentName = args(0)
    ao.Parameters.Side = [Enum].Parse(GetType(eOrderSide), args(1))
    ao.Parameters.Type = [Enum].Parse(GetType(eOrderType), args(2))
    ' Val stops at the first character it cannot read, gives 0 for text with no number, and always
    ' takes a dot as the decimal separator.
    ao.Parameters.Price = Val(args(3))
    ao.Parameters.Quantity = CInt(args(4))
    For i = 0 To 3
      ao.Properties(i).Value = args(5 + i)
    Next
    ao.AlgorithmicOrderPropertiesDefined()
    ao.StartExecution()

    Dim instrument = ao.GetInstrumentByName(args(0))
    ' Events begin after the nine settings; each one is either "fill" or a volume that CInt reads.
    For Each item In args.Skip(9)
      If ao.IsFinal Then Exit For
      Console.WriteLine("Event: " & item)
      If item = "fill" Then
        ' A fill completes the first order still working; if none is working, order is Nothing and
        ' the next line throws.
        Dim order = ao.Orders.Find(Function(o) Not o.IsFinal)
        order.FilledQuantity = order.Quantity
        ao.OrderChanged(eChangeType.ctChanged, order, Nothing, Nothing, Nothing)
      Else
        Dim quotes = If(ao.Parameters.Side = eOrderSide.osdBuy, instrument.DOMBids, instrument.DOMAsks)
        quotes.Clear()
        quotes.Add(New CQGQuote(ao.Parameters.Price, CInt(item)))
        ao.InstrumentDOMChanged(instrument, Nothing, Nothing)
      End If
    Next
  End Sub
End Module
