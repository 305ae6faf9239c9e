' Stand-in for the trading API's interop types (namespace CQG), which can't be had here.
Namespace CQG
  Public Enum eChangeType
    ctChanged
  End Enum

  Public Enum eOrderStatus
    osInOrderBook
    osCanceled
  End Enum

  Public Enum eOrderSide
    osdBuy
    osdSell
  End Enum

  Public Enum eOrderType
    otLimit
    otMarket
  End Enum

  Public Enum eOrderDuration
    odGoodTillCanceled
  End Enum

  Public Class CQGCEL
    Public Event InstrumentSubscribed(ByVal symbol As String, ByVal instrument As CQGInstrument)

    ''' <summary>
    ''' Raises InstrumentSubscribed at once, on the calling thread, with an instrument that carries
    ''' only its name and empty books, unlike the CQG API, where the event arrives later once the
    ''' server has answered.
    ''' </summary>
    Public Sub NewInstrument(ByVal symbol As String)
      RaiseEvent InstrumentSubscribed(symbol, New CQGInstrument With {.FullName = symbol})
    End Sub
  End Class

  Public Class CQGInstrument
    Public FullName As String
    Public DOMAsks As New CQGDOMQuotes
    Public DOMBids As New CQGDOMQuotes
  End Class

  Public Class CQGDOMQuotes
    Inherits List(Of CQGQuote)

    ' The quote at the price, else with nearest True the quote nearest to it.
    Public Function ItemByPrice(ByVal price As Double, ByVal nearest As Boolean) As CQGQuote
      Dim quote = Find(Function(q) q.Price = price)
      If quote Is Nothing AndAlso nearest Then quote = Me.OrderBy(Function(q) Math.Abs(q.Price - price)).FirstOrDefault()
      Return quote
    End Function
  End Class

  Public Class CQGQuote
    Public Price As Double
    Public Volume As Integer
    Public HasVolume As Boolean = True
    Public IsValid As Boolean = True

    Public Sub New(ByVal price As Double, ByVal volume As Integer)
      Me.Price = price
      Me.Volume = volume
    End Sub
  End Class

  Public Class CQGOrder
    Public GUID As String = System.Guid.NewGuid().ToString()
    Public Name, InstrumentName As String
    Public Type As eOrderType
    Public Duration As eOrderDuration
    Public Side As eOrderSide
    Public Quantity, FilledQuantity As Integer
    Public Price As Double
    Public GWStatus As eOrderStatus

    Public ReadOnly Property IsFinal As Boolean
      Get
        Return GWStatus <> eOrderStatus.osInOrderBook
      End Get
    End Property
  End Class

  Public Class CQGOrderProperties
  End Class

  Public Class CQGFill
  End Class

  Public Class CQGError
  End Class
End Namespace
