' Holds one internal production order's fields in a single shared instance that the database fills
' in. CreateManager only creates the empty instance under a lock, so callers must call Initialize
' with an order ID before the fields mean anything. Initialize reads each column as text and
' parses it, substituting -1, a default status or the current time when parsing fails. Because the
' instance is shared, each Initialize call overwrites the order seen by every holder.
Imports UTS_Core.UTSModule.DbTableModel.Customer

Namespace UTSModule.Production
''' <summary>
''' 内部订单管理
''' </summary>
Public Class InternalOrderManager
    ''' <summary>
    ''' ID and OrderID stay -1 until Initialize finds a matching row.
    ''' </summary>
    Public Property ID As Integer = -1
    Public Property OrderID As Integer = -1
    Public Property InternalNo As String
    Public Property CompanyID As Integer
    Public Property ProductID As Integer
    Public Property ProductTypeID As Integer
    Public Property CreateTime As Date
    Public Property DeliveryTime As Date
    Public Property ObjectiveYield As Integer
    Public Property ObjectiveYieldTotal As Integer
    Public Property OrderStatus As Integer


    Private Sub New()

    End Sub
    Private Shared ReadOnly InitLock As New Object()
    Private Shared _manager As InternalOrderManager
    ''' <summary>
    ''' 创建OrderManager
    ''' </summary>
    ''' <returns></returns>
    Public Shared Function CreateManager() As InternalOrderManager
        ' Double-checked creation. Unlike the other managers, nothing is loaded here.
        If _manager Is Nothing Then
            SyncLock InitLock
                Threading.Thread.MemoryBarrier()
                If _manager Is Nothing Then
                    _manager = New InternalOrderManager()
                End If
            End SyncLock
        End If
        Return _manager
    End Function

    ''' <summary>
    ''' 初始化内部订单
    ''' </summary>
    ''' <param name="internalOrderID">内部生产订单ID</param>
    Public Sub Initialize(internalOrderID As Integer)
        Dim queryTable As DataTable = DbConnect.DbConnector.GetInternalOrder(internalOrderID)

        ' When there is no row, every field keeps its previous value, including those of an order
        ' loaded earlier.
        If queryTable.Rows.Count = 0 Then
            Exit Sub
        End If
        ID = internalOrderID

        Dim orderIDStr As String = queryTable.Rows(0)(OrderInternalTable.ColNames.OrderID.ToString).ToString
        ' A null column becomes "" and fails TryParse, which writes 0 before the fallback replaces
        ' it with -1.
        If Not Integer.TryParse(orderIDStr, OrderID) Then
            OrderID = -1
        End If


        Dim orderStatusStr As String = queryTable.Rows(0)(OrderInternalTable.ColNames.OrderStatus.ToString).ToString
        ' OrderStatus is stored as an Integer, so the enum fallback is kept as its numeric value.
        If Not Integer.TryParse(orderStatusStr, OrderStatus) Then
            OrderStatus = OrderStatusEnum.ProductionPlan
        End If

        Dim companyIDStr As String = queryTable.Rows(0)(OrderInternalTable.ColNames.CompanyID.ToString).ToString
        If Not Integer.TryParse(companyIDStr, CompanyID) Then
            CompanyID = -1
        End If

        Dim productID_Str As String = queryTable.Rows(0)(OrderInternalTable.ColNames.ProductID.ToString).ToString
        If Not Integer.TryParse(productID_Str, ProductID) Then
            ProductID = -1
        End If

        Dim productTypeIDStr As String = queryTable.Rows(0)(OrderInternalTable.ColNames.ProductTypeID.ToString).ToString
        If Not Integer.TryParse(productTypeIDStr, ProductTypeID) Then
            ProductTypeID = -1
        End If
        Dim objectiveYieldStr As String = queryTable.Rows(0)(OrderInternalTable.ColNames.ObjectiveYield.ToString).ToString
        If Not Integer.TryParse(objectiveYieldStr, ObjectiveYield) Then
            ObjectiveYield = -1
        End If
        Dim objectiveYieldTotalStr As String = queryTable.Rows(0)(OrderInternalTable.ColNames.ObjectiveYieldTotal.ToString).ToString
        If Not Integer.TryParse(objectiveYieldTotalStr, ObjectiveYieldTotal) Then
            ObjectiveYieldTotal = -1
        End If
        Dim createTimeStr As String = queryTable.Rows(0)(OrderInternalTable.ColNames.CreateTime.ToString).ToString
        ' Date.TryParse uses the current culture. Unparseable or null times fall back to the
        ' moment of loading.
        If Not Date.TryParse(createTimeStr, CreateTime) Then
            CreateTime = Now
        End If
        Dim deliveryTimeStr As String = queryTable.Rows(0)(OrderInternalTable.ColNames.DeliveryTime.ToString).ToString
        If Not Date.TryParse(deliveryTimeStr, DeliveryTime) Then
            DeliveryTime = Now
        End If
        ' CStr throws on a DBNull value, unlike the other columns. Since this runs last, the
        ' fields above are already overwritten when it throws.
        InternalNo = CStr(queryTable.Rows(0)(OrderInternalTable.ColNames.InternalNo.ToString))
    End Sub
End Class
End Namespace
