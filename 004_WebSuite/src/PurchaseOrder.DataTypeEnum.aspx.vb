Partial Public Class PurchaseOrder_PurchaseOrder
    Inherits BasePage

    ''' <summary>
    ''' Ship-to types by their place in cmbShipTo, whose index is what a purchase order stores as
    ''' ShipToType (0 client, 1 client contact, 2 project, 3 custom address). Employee is the fifth
    ''' place, the one the order load reads without an ID of its own; the list offers no such entry.
    ''' </summary>
    Private Enum enumDataType
        Employee = 4
    End Enum
End Class
