Option Strict On
Option Explicit On

Partial Public Class FileUploader
    
    '''<summary>
    '''gcFileUpload control.
    '''</summary>
    '''<remarks>
    '''Auto-generated field.
    '''To modify move field declaration from designer file to code-behind file.
    '''</remarks>
    Protected WithEvents gcFileUpload As Global.System.Web.UI.WebControls.FileUpload
End Class
