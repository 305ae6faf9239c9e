Partial Public Class VTC_AlgorithmicOrder

  Private Const REPLACE_STR As String = "Replace"
  ''' <summary>
  ''' The tests expect this text in property slots 2 and 3 when a slot does not apply: in both slots
  ''' under Cancel, and in the size slot alone when the base quantity is used.
  ''' </summary>
  Private Const NOT_APPLICABLE_TEXT As String = "N/A"

  Private m_InstrumentSubscribed As Boolean
  Private m_AOThreshold As UInteger
  Private m_AOOrderAction As String
  Private m_AOUseBaseOrderQuantity As Boolean
  Private m_AOReplaceQuantity As Integer
  Private m_OrderGuid As String

  ''' <summary>
  ''' Properties starts empty in the base class, so these four become slots 0 to 3, which callers
  ''' fill by index; the values given here stay as the defaults for any slot left unset.
  ''' </summary>
  Public Sub New()
    ' Slots in the order that AlgorithmicOrderPropertiesDefined reads them.
    Properties.Add(New modAlgorithmicOrderHelper.AlgorithmicOrderDisplayProperty("Volume Threshold", 0))
    Properties.Add(New modAlgorithmicOrderHelper.AlgorithmicOrderDisplayProperty("Action (Cancel or Replace)", "Cancel"))
    Properties.Add(New modAlgorithmicOrderHelper.AlgorithmicOrderDisplayProperty("Use Base Order Quantity", False))
    Properties.Add(New modAlgorithmicOrderHelper.AlgorithmicOrderDisplayProperty("Replace Order Size", 0))
  End Sub

End Class
