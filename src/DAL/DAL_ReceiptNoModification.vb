''' <summary>Branch, product and account look-ups of the receipt number modification screen: those of future marking.</summary>
Public Class DAL_ReceiptNoModification
    Inherits DAL_FMarking
End Class
