Namespace Cylaza.Mediware.CAS.Domain

    Public Class InvestigationPackageDTO
        Public Property PackageCode As String
        Public Property ProcedureCode As String
        Public Property ProcedureName As String
        Public Property ActualQuantity As Integer
        Public Property ApprovedQuantity As Integer
        Public Property Rate As Double
        Public Property MHCode As String
        Public Property BillOutlet As String
        Public Property OutletCode As String
        Public Property ApprovalRequired As Boolean
        ''' <summary>
        ''' Save updates an edited item and deletes a removed one by ItemSlno; with neither flag
        ''' set, it inserts the item as new.
        ''' </summary>
        Public Property ItemEditted As Boolean
        Public Property Removed As Boolean
        Public Property UserCode As String
        Public Property ItemSlno As Integer
        ''' <summary>
        ''' Save writes new items with its own request number, not with this value.
        ''' </summary>
        Public Property PRSlno As String
    End Class

End Namespace
