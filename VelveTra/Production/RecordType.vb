Namespace Production
''' <summary>
''' The kind of record a production work order template or batch is for, sent as @RecordTypeID: the work order
''' type of its work orders.
''' </summary>
Public Enum RecordType As Integer
    Mark = ProductionWorkOrder.WorkOrderType.ContractMark
    Item = ProductionWorkOrder.WorkOrderType.ContractMarkItem
End Enum
End Namespace
