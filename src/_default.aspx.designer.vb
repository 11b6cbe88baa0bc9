Option Strict On
Option Explicit On

Partial Public Class _default

    '''<summary>
    '''theform control.
    '''</summary>
    '''<remarks>
    '''Auto-generated field.
    '''To modify move field declaration from designer file to code-behind file.
    '''</remarks>
    Protected theform As Global.System.Web.UI.HtmlControls.HtmlGenericControl

    '''<summary>
    '''theresult control.
    '''</summary>
    '''<remarks>
    '''Auto-generated field.
    '''To modify move field declaration from designer file to code-behind file.
    '''</remarks>
    Protected WithEvents theresult As Global.System.Web.UI.HtmlControls.HtmlGenericControl

    '''<summary>
    '''zippedfiles control.
    '''</summary>
    '''<remarks>
    '''Auto-generated field.
    '''To modify move field declaration from designer file to code-behind file.
    '''</remarks>
    Protected WithEvents zippedfiles As Global.System.Web.UI.HtmlControls.HtmlGenericControl
End Class
