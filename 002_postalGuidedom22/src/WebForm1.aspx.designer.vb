Partial Public Class WebForm1

    '''<summary>
    '''      Label5 コントロール。
    '''</summary>
    Protected WithEvents Label5 As System.Web.UI.WebControls.Label

    '''<summary>
    '''      DataGrid1 コントロール。
    '''</summary>
    Protected WithEvents DataGrid1 As System.Web.UI.WebControls.DataGrid

    '''<summary>
    '''      DropDownList1 コントロール。
    '''</summary>
    Protected WithEvents DropDownList1 As System.Web.UI.WebControls.DropDownList

    '''<summary>
    '''      Label3 コントロール。
    '''</summary>
    Protected WithEvents Label3 As System.Web.UI.WebControls.Label

    '''<summary>
    '''      Textbox2 コントロール。
    '''</summary>
    Protected WithEvents Textbox2 As System.Web.UI.WebControls.TextBox

    '''<summary>
    '''      RequiredFieldValidator1 コントロール。
    '''</summary>
    Protected WithEvents RequiredFieldValidator1 As System.Web.UI.WebControls.RequiredFieldValidator

    '''<summary>
    '''      TextBox1 コントロール。
    '''</summary>
    Protected WithEvents TextBox1 As System.Web.UI.WebControls.TextBox

    '''<summary>
    '''      Label2 コントロール。
    '''</summary>
    Protected WithEvents Label2 As System.Web.UI.WebControls.Label

    '''<summary>
    '''      Label7 コントロール。
    '''</summary>
    Protected WithEvents Label7 As System.Web.UI.WebControls.Label

    '''<summary>
    '''      Label1 コントロール。
    '''</summary>
    Protected WithEvents Label1 As System.Web.UI.WebControls.Label

    '''<summary>
    '''      Button1 コントロール。
    '''</summary>
    Protected WithEvents Button1 As System.Web.UI.WebControls.Button

End Class
