' Loads product type rows from the database into an in-memory list and answers lookups between a
' product type's numeric ID and its name. CreateManager builds one shared manager and fills its
' list through InitializeProductType before publishing it. The lookup methods then scan that list
' in load order. InitializeProductType can also be called again to reload the list.
Imports UTS_Core.UTSModule.DbConnect

Namespace UTSModule.Production
    Public Class ProductTypeManager
        Private Shared _manager As ProductTypeManager
        Private ReadOnly _productTypeList As List(Of ProductType)
        Private Shared ReadOnly InitLock As New Object
        Private Sub New()
            _productTypeList = New List(Of ProductType)
        End Sub
        ''' <summary>
        ''' Double-checked locking: the new manager is assigned to the shared field only after its
        ''' list is filled, so no caller sees a half-loaded instance; if loading throws, the field
        ''' stays Nothing and the next call tries again.
        ''' </summary>
        Public Shared Function CreateManager() As ProductTypeManager
            If _manager Is Nothing Then
                SyncLock InitLock
                    If _manager Is Nothing Then
                        Dim manager As New ProductTypeManager()
                        manager.InitializeProductType()
                        _manager = manager
                    End If
                End SyncLock
            End If
            Return _manager
        End Function
        Public Sub InitializeProductType()
            Dim dtProductTypes As DataTable = DbConnector.GetAllProductTypes
            ' Clearing first makes a reload replace the existing entries rather than append to
            ' them.
            _productTypeList.Clear()
            For Each dr As DataRow In dtProductTypes.Rows
                Dim id As Integer = dr($"{DbTableModel.Customer.ProductTypesTable.ColNames.ID}")
                Dim types As String = dr($"{DbTableModel.Customer.ProductTypesTable.ColNames.ProductType}").ToString
                _productTypeList.Add(New ProductType(id, types))
            Next
        End Sub
        Public Function GetAllProductType() As String()
            If _productTypeList.Count <= 0 Then Return {}
            Dim result As String() = New String(_productTypeList.Count - 1) {}
            For index As Integer = 0 To _productTypeList.Count - 1
                result(index) = _productTypeList(index).ProductType
            Next
            Return result
        End Function
        ''' <summary>
        ''' The argument is matched against ID, not list position; the first match wins, and an
        ''' unknown ID returns an empty string.
        ''' </summary>
        Public Function GetProductType(index As Integer) As String
            Dim types As String = String.Empty
            For Each pro As ProductType In _productTypeList
                If pro.IDEqual(index) Then
                    types = pro.ProductType
                    Exit For
                End If
            Next
            Return types
        End Function
        ''' <summary>
        ''' The comparison ignores case and returns the stored ID, so with an entry (3, "Router")
        ''' the call GetProductIndex("router") gives 3; no match gives -1.
        ''' </summary>
        Public Function GetProductIndex(type As String) As Integer
            Dim index As Integer = -1
            For Each pro As ProductType In _productTypeList
                If pro.TypesEqual(type) Then
                    index = pro.ID
                    Exit For
                End If
            Next
            Return index
        End Function
    End Class
    Public Class ProductType
        Property ID As Integer
        Property ProductType As String
        Public Sub New(id As Integer, type As String)
            Me.ID = id
            ProductType = type
        End Sub
        Public Function TypesEqual(type As String) As Boolean
            Return String.Compare(ProductType, type, True) = 0
        End Function
        Public Function IDEqual(index As Integer) As Boolean
            Return ID = index
        End Function
    End Class
End Namespace
