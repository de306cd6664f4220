Partial Public Class Reports_Reportcompare_Viewdetail

    '''<summary>
    '''GvReport control.
    '''</summary>
    Protected WithEvents GvReport As Global.System.Web.UI.WebControls.GridView

    '''<summary>
    '''txtProHis control.
    '''</summary>
    Protected WithEvents txtProHis As Global.System.Web.UI.WebControls.Label

    '''<summary>
    '''gvPromo control.
    '''</summary>
    Protected WithEvents gvPromo As Global.System.Web.UI.WebControls.GridView

    '''<summary>
    '''txtOrder control.
    '''</summary>
    Protected WithEvents txtOrder As Global.System.Web.UI.WebControls.Label

    '''<summary>
    '''gvOrder control.
    '''</summary>
    Protected WithEvents gvOrder As Global.System.Web.UI.WebControls.GridView

    '''<summary>
    '''form1 control.
    '''</summary>
    Protected WithEvents form1 As Global.System.Web.UI.HtmlControls.HtmlForm

End Class
