' Stand-in for the host application that loads and calls algorithmic orders, which can't be had here.
Imports CQG

Namespace CQGAlgorithmicOrderBuilder
  Public MustInherit Class CQGAlgorithmicOrder
    Public WithEvents CEL As New CQGCEL
    Public Parameters As New AlgorithmicOrderParameters
    Public Properties As New List(Of modAlgorithmicOrderHelper.AlgorithmicOrderDisplayProperty)
    Public Instruments As New List(Of CQGInstrument)
    Public Orders As New List(Of CQGOrder)
    Public IsFinal As Boolean
    Public ID As String = "1"
    Public UENamePrefix As String = "AO"

    Public Overridable Sub StartExecution()
      IsFinal = False
    End Sub

    Public Overridable Sub StopExecution()
      IsFinal = True
      Log("Stopped.")
    End Sub

    Public Overridable Sub AlgorithmicOrderPropertiesDefined()
    End Sub

    Public Overridable Sub InstrumentSubscribed(ByVal cqg_symbol As String, ByVal cqg_instrument As CQGInstrument) Handles CEL.InstrumentSubscribed
      Instruments.Add(cqg_instrument)
    End Sub

    Public Overridable Sub OrderChanged(ByVal change_type As eChangeType, ByVal cqg_order As CQGOrder, ByVal old_properties As CQGOrderProperties, ByVal cqg_fill As CQGFill, ByVal cqg_error As CQGError)
    End Sub

    Public Overridable Sub InstrumentDOMChanged(ByVal cqg_instrument As CQGInstrument, ByVal prev_asks As CQGDOMQuotes, ByVal prev_bids As CQGDOMQuotes)
    End Sub

    Public Function GetInstrumentByName(ByVal name As String) As CQGInstrument
      Return Instruments.Find(Function(i) i.FullName = name)
    End Function

    Public Function GetOrderByGUID(ByVal guid As String) As CQGOrder
      Return Orders.Find(Function(o) o.GUID = guid)
    End Function

    ''' <summary>
    ''' The order is in the book as soon as this returns, since GWStatus keeps the enum's first
    ''' value, and no OrderChanged follows; with the CQG API, placing an order is a request and
    ''' status changes arrive later through OrderChanged.
    ''' </summary>
    Public Sub CreateAndPlaceOrder(ByVal type As eOrderType, ByVal instrument_name As String, ByVal quantity As Integer, ByVal side As eOrderSide, ByVal limit_price As Double, ByVal stop_price As Double, ByVal name As String, ByRef order As CQGOrder, ByVal order_properties As CQGOrderProperties, ByVal duration As eOrderDuration)
      order = New CQGOrder With {.Type = type, .InstrumentName = instrument_name, .Quantity = quantity, .Side = side, .Price = limit_price, .Name = name, .Duration = duration}
      Orders.Add(order)
      Log(String.Format("Placed {0}: {1} {2} {3} at {4}.", name, side, quantity, instrument_name, limit_price))
    End Sub

    ''' <summary>
    ''' Sets the status to canceled at once and raises no OrderChanged, whereas the CQG API only
    ''' requests the cancel and reports its outcome later.
    ''' </summary>
    Public Sub CancelOrder(ByVal order As CQGOrder)
      order.GWStatus = eOrderStatus.osCanceled
      Log("Cancelled " & order.Name & ".")
    End Sub

    Private Sub Log(ByVal message As String)
      frmMain.ProcessMessage(message, modConstantsAndEnums.eLogLevel.Info, modConstantsAndEnums.eMessageAccessibilityLevel.All, 0)
    End Sub
  End Class

  Public Class AlgorithmicOrderParameters
    Public InstrumentName As String
    Public Side As eOrderSide
    Public Type As eOrderType
    Public Price As Double
    Public Quantity As Integer
  End Class

  Public Class CQGAlgorithmicOrderException
    Inherits Exception

    Public Sub New(ByVal message As String, ByVal ParamArray args() As Object)
      MyBase.New(String.Format(message, args))
    End Sub
  End Class

  Public Module modAlgorithmicOrderHelper
    Public Class AlgorithmicOrderDisplayProperty
      Public Name As String
      Public Value As Object

      Public Sub New(ByVal name As String, ByVal value As Object)
        Me.Name = name
        Me.Value = value
      End Sub
    End Class

    Public Function GetAlgorithmicOrderNumberFormat() As String
      Return "000"
    End Function
  End Module

  Public Module modConstantsAndEnums
    Public Enum eLogLevel
      Info
      [Error]
    End Enum

    Public Enum eMessageAccessibilityLevel
      All
    End Enum
  End Module

  Public Module frmMain
    Public Sub ProcessMessage(ByVal message As String, ByVal level As modConstantsAndEnums.eLogLevel, ByVal accessibility As modConstantsAndEnums.eMessageAccessibilityLevel, ByVal code As Integer)
      Console.WriteLine(level.ToString() & ": " & message)
    End Sub
  End Module
End Namespace
