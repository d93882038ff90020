''' <summary>
''' Page sizes passed to mdlData.gf_GetDataTable by the dashboard lists, which read all rows
''' (GetAllRows), so the page size only fixes the start record at 0; 4 is the size the other
''' callers pass.
''' </summary>
Public Enum DataRowType As Short
    Anyrows = 4
End Enum
