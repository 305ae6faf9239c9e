' Watches the book level at a limit order's price and, when liquidity there thins out, pulls the
' order and optionally places an opposite-side replacement. StartExecution requests the
' instrument, InstrumentSubscribed places the base order once the named instrument arrives, and
' PlaceOrder stores its GUID in m_OrderGuid. OrderChanged and InstrumentDOMChanged then both ask
' OrderCanBeProcessed whether to act. When it says yes, they cancel the order, call
' PlaceOrder(True) if the action is replace, and stop execution.
Imports CQGAlgorithmicOrderBuilder
Imports CQG

Partial Public Class VTC_AlgorithmicOrder
  Inherits CQGAlgorithmicOrder

#Region "Methods"

  Public Overrides Sub StartExecution()
    MyBase.StartExecution()

    ' Cleared here so that InstrumentSubscribed places the base order exactly once per execution,
    ' even if subscription callbacks repeat.
    m_InstrumentSubscribed = False

    ' Obtain information related to the instrument.
    ' e.g. for ES Time and sales subscribe you need:
    '  With <Parameters>.InstrumentName = "ES".
    ' e.g. for ES-M1 order book subscribe you need:
    '  With <Parameters>.InstrumentName = "ES-U1" (use name of the particular ES umbrella contract).
    CEL.NewInstrument(Parameters.InstrumentName)
  End Sub

  Public Overrides Sub StopExecution()
    ' Order has been replaced, canceled, or filled. You need to stop execution.
    MyBase.StopExecution()
  End Sub
#End Region

#Region "Event Manager Override"


  Public Overrides Sub AlgorithmicOrderPropertiesDefined()
    ' Property order is fixed: 0 threshold, 1 action, 2 use-base-quantity flag, 3 replace
    ' quantity.
    m_AOThreshold = CUInt(Properties(0).Value)
    m_AOOrderAction = CStr(Properties(1).Value)
    ' Any action other than replace makes both quantity settings meaningless, so they are shown as
    ' not applicable and zeroed.
    If Not m_AOOrderAction = REPLACE_STR Then
      ' Cancel order
      Properties(2) = New modAlgorithmicOrderHelper.AlgorithmicOrderDisplayProperty _
        (Properties(2).Name, NOT_APPLICABLE_TEXT)

      Properties(3) = New modAlgorithmicOrderHelper.AlgorithmicOrderDisplayProperty _
        (Properties(3).Name, NOT_APPLICABLE_TEXT)

      m_AOUseBaseOrderQuantity = False
      m_AOReplaceQuantity = 0
    Else
      ' Replace Order
      If CBool(Properties(2).Value) Then
        ' Use base order quantity
        Properties(3) = New modAlgorithmicOrderHelper.AlgorithmicOrderDisplayProperty _
          (Properties(3).Name, NOT_APPLICABLE_TEXT)

        m_AOUseBaseOrderQuantity = True
        m_AOReplaceQuantity = 0
      Else
        ' Do not use base order quantity
        m_AOUseBaseOrderQuantity = False
        ' A value below 1 here is not rejected now; PlaceOrder rejects it, which stops the order
        ' before even the base order is sent.
        m_AOReplaceQuantity = CInt(Properties(3).Value)
      End If
    End If

    ' Clean up other argument values
    m_OrderGuid = Nothing
  End Sub

  Public Overrides Sub InstrumentSubscribed(ByVal cqg_symbol As String, ByVal cqg_instrument As CQGInstrument)
    ' Later callbacks are ignored once the matching instrument has triggered the base order.
    If m_InstrumentSubscribed Then Exit Sub

    MyBase.InstrumentSubscribed(cqg_symbol, cqg_instrument)

    ' Only the configured instrument triggers placement; other symbols still reach the base
    ' handler.
    If cqg_instrument.FullName = Parameters.InstrumentName Then
      m_InstrumentSubscribed = True
      PlaceOrder(False)
    End If
  End Sub

  Public Overrides Sub OrderChanged(ByVal change_type As CQG.eChangeType, ByVal cqg_order As CQGOrder, ByVal old_properties As CQGOrderProperties, ByVal cqg_fill As CQGFill, ByVal cqg_error As CQGError)
    Try
      MyBase.OrderChanged(change_type, cqg_order, old_properties, cqg_fill, cqg_error)

      ' Only events for the tracked order matter, and nothing is done once this algorithmic order
      ' is already final.
      If Not cqg_order.GUID = m_OrderGuid OrElse IsFinal Then Exit Sub

      ' A fill of any size, or a final state, ends monitoring without cancelling or replacing.
      If cqg_order.IsFinal OrElse cqg_order.FilledQuantity > 0 Then
        StopExecution()
      Else
        Dim instr As CQGInstrument = GetInstrumentByName(cqg_order.InstrumentName)
        If OrderCanBeProcessed(cqg_order, instr) Then
          CancelOrder(cqg_order)

          If m_AOOrderAction = REPLACE_STR Then
            PlaceOrder(True)
          End If

          StopExecution()
        End If
      End If
    Catch ex As Exception
      frmMain.ProcessMessage(ex.Message, modConstantsAndEnums.eLogLevel.Error, modConstantsAndEnums.eMessageAccessibilityLevel.All, 100)
    End Try
  End Sub

  Public Overrides Sub InstrumentDOMChanged(ByVal cqg_instrument As CQGInstrument, ByVal prev_asks As CQGDOMQuotes, ByVal prev_bids As CQGDOMQuotes)
    Try
      ' DOM updates drive the same cancel/replace decision as order updates, for the configured
      ' instrument only.
      If IsFinal OrElse Not cqg_instrument.FullName = Parameters.InstrumentName Then Exit Sub

      ' The input argument "cqg_instrument" contains instrument information.
      ' e.g. best ask: CQGQuote = cqg_instrument.DOMAsks.Item(1)
      ' e.g. best bid: CQGQuote = cqg_instrument.DOMBids.Item(1)
      Dim ao_order As CQGOrder = GetOrderByGUID(m_OrderGuid)
      If OrderCanBeProcessed(ao_order, cqg_instrument) Then
        CancelOrder(ao_order)
        If m_AOOrderAction = REPLACE_STR Then
          PlaceOrder(True)
        End If
        StopExecution()
      End If
    Catch ex As Exception
      frmMain.ProcessMessage(ex.Message, modConstantsAndEnums.eLogLevel.Error, modConstantsAndEnums.eMessageAccessibilityLevel.All, 100)
    End Try
  End Sub

#End Region

#Region "Helper Methods"

  Private Function OrderCanBeProcessed(ByVal cqg_order As CQGOrder, ByVal cqg_instrument As CQGInstrument) As Boolean
    Try
      ' Only an order currently resting in the book can be pulled.
      If cqg_order Is Nothing OrElse cqg_instrument Is Nothing OrElse cqg_order.GWStatus <> eOrderStatus.osInOrderBook Then Return False

      Dim domQuotes As CQGDOMQuotes = Nothing
      ' The book side checked is the order's own side: asks for a sell, bids for a buy.
      If Parameters.Side = eOrderSide.osdSell Then
        domQuotes = cqg_instrument.DOMAsks
      ElseIf Parameters.Side = eOrderSide.osdBuy Then
        domQuotes = cqg_instrument.DOMBids
      End If

      If domQuotes Is Nothing OrElse domQuotes.Count = 0 Then Return False

      Dim price = Math.Round(Parameters.Price, 15) ' rounding is introduced to avoid unexpected decimal point difference during double values comparison
      Dim quote = domQuotes.ItemByPrice(price, True)

      ' A missing or invalid quote is treated as vanished liquidity. A quote at a different price
      ' also counts when a threshold is set.
      If quote Is Nothing OrElse Not quote.IsValid OrElse (quote.Price <> price AndAlso m_AOThreshold > 0) Then
        Return True
      End If

      ' Example: threshold 50 with 30 lots at the order's price gives True, so the order is
      ' pulled; with 80 lots it stays.
      Return (quote.HasVolume AndAlso quote.Volume < m_AOThreshold)
    Catch ex As Exception
      frmMain.ProcessMessage(ex.Message, modConstantsAndEnums.eLogLevel.Error, modConstantsAndEnums.eMessageAccessibilityLevel.All, 100)
      Return False
    End Try
  End Function

  ''' <summary>
  ''' isReplaceOrder False places the base order; True places the follow-up after a cancel.
  ''' </summary>
  Private Sub PlaceOrder(ByVal isReplaceOrder As Boolean)
    Try
      ' limit orders only
      If Not Parameters.Type = eOrderType.otLimit Then Throw New CQGAlgorithmicOrderException("Only limit type orders supported.")

      ' Replace Order Quantity must be greater than 0
      If (m_AOReplaceQuantity < 1) AndAlso (m_AOOrderAction = REPLACE_STR) AndAlso (Not m_AOUseBaseOrderQuantity) Then
        Throw New CQGAlgorithmicOrderException("Can not create order. The order size should be greater than 0.")
      End If

      ' Get the Instrument
      Dim l_ActiveInstrument As CQGInstrument = GetInstrumentByName(Parameters.InstrumentName)

      If l_ActiveInstrument Is Nothing Then Throw New CQGAlgorithmicOrderException("Can not create order. Instrument '{0}' is not subscribed yet.", Parameters.InstrumentName)

      ' replace order side
      Dim orderSide As eOrderSide = eOrderSide.osdBuy
      ' A replacement always takes the opposite side. A buy base becomes a sell, and a sell base
      ' keeps the default buy.
      If Parameters.Side = eOrderSide.osdBuy AndAlso isReplaceOrder Then
        orderSide = eOrderSide.osdSell
      ElseIf Not isReplaceOrder Then
        orderSide = Parameters.Side
      End If

      ' replace order quantity
      Dim qty As Integer = Parameters.Quantity
      ' The base quantity is used unless this is a replacement and the replace quantity was
      ' chosen.
      If Not m_AOUseBaseOrderQuantity AndAlso isReplaceOrder Then
        qty = m_AOReplaceQuantity
      End If

      ' Use "CreateAndPlaceOrder" to place your order
      Dim replace_order As CQGOrder = Nothing
      ' The order is always a good-till-cancelled limit at the configured price, whatever the
      ' side.
      CreateAndPlaceOrder(CQG.eOrderType.otLimit, Parameters.InstrumentName, qty, orderSide, Parameters.Price, Double.NaN, UENamePrefix + ID + 1.ToString(modAlgorithmicOrderHelper.GetAlgorithmicOrderNumberFormat), replace_order, Nothing, CQG.eOrderDuration.odGoodTillCanceled)
      ' The replacement's GUID overwrites the base order's, so later events track the new order.
      m_OrderGuid = replace_order.GUID
    Catch ex As Exception
      ' Any failure stops the algorithmic order before the message is logged.
      StopExecution()
      frmMain.ProcessMessage(ex.Message, modConstantsAndEnums.eLogLevel.Error, modConstantsAndEnums.eMessageAccessibilityLevel.All, 100)
    End Try
  End Sub

#End Region

End Class
