' Holds one customer order's fields as public fields. An OrderID of -1 marks an object that has
' not been filled in yet.
Namespace UTSModule.Production
Public Class CustomerOrderManager
    Public OrderID As Integer
    Public OrderNo As String
    Public OrderStatus As OrderStatusEnum
    Public OrderCount As Integer
    Public ProductID As Integer
    Public CompanyID As Integer
    Public DeliveryTime As Date
    Public CreateTime As Date

    Public CostPrice As Double
    Public TransactPrice As Double

    Public Sub New()
        OrderID = -1
        OrderStatus = OrderStatusEnum.Suspend
    End Sub
    ''' <summary>
    ''' Returns False only while OrderID is still the constructor's -1 sentinel; any other value,
    ''' including 0, counts as initialized.
    ''' </summary>
    Public Function IsInitialized() As Boolean
        If OrderID = -1 Then Return False
        Return True
    End Function

End Class
End Namespace
