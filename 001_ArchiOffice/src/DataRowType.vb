''' <summary>
''' Page size passed to mdlData.gf_GetDataTable by the lists that read all rows (GetAllRows), so
''' the page size only fixes the start record at 0.
''' </summary>
Public Enum DataRowType As Short
    Anyrows = 4
End Enum
