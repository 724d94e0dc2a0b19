Partial Public Class Inventory_TransferWithCostDocument

    '''<summary>
    '''menu control.
    '''</summary>
    Protected WithEvents menu As Global.UserControl_Menu

    '''<summary>
    '''lt control.
    '''</summary>
    Protected WithEvents lt As Global.System.Web.UI.WebControls.Label

    '''<summary>
    '''btnCreateDocument control.
    '''</summary>
    Protected WithEvents btnCreateDocument As Global.System.Web.UI.HtmlControls.HtmlButton

    '''<summary>
    '''btnSearchRequestDocument control.
    '''</summary>
    Protected WithEvents btnSearchRequestDocument As Global.System.Web.UI.HtmlControls.HtmlButton

    '''<summary>
    '''btnSeachDocument control.
    '''</summary>
    Protected WithEvents btnSeachDocument As Global.System.Web.UI.HtmlControls.HtmlButton

    '''<summary>
    '''btnSave control.
    '''</summary>
    Protected WithEvents btnSave As Global.System.Web.UI.HtmlControls.HtmlButton

    '''<summary>
    '''btnTemplate control.
    '''</summary>
    Protected WithEvents btnTemplate As Global.System.Web.UI.HtmlControls.HtmlButton

    '''<summary>
    '''btnAppove control.
    '''</summary>
    Protected WithEvents btnAppove As Global.System.Web.UI.HtmlControls.HtmlButton

    '''<summary>
    '''btnCancelDocment control.
    '''</summary>
    Protected WithEvents btnCancelDocment As Global.System.Web.UI.HtmlControls.HtmlButton

    '''<summary>
    '''btnPreview control.
    '''</summary>
    Protected WithEvents btnPreview As Global.System.Web.UI.HtmlControls.HtmlButton

    '''<summary>
    '''btnPrint control.
    '''</summary>
    Protected WithEvents btnPrint As Global.System.Web.UI.HtmlControls.HtmlButton

    '''<summary>
    '''hdfDocumentID control.
    '''</summary>
    Protected WithEvents hdfDocumentID As Global.System.Web.UI.WebControls.HiddenField

    '''<summary>
    '''hdfDocumentShopID control.
    '''</summary>
    Protected WithEvents hdfDocumentShopID As Global.System.Web.UI.WebControls.HiddenField

    '''<summary>
    '''hdfIndexList control.
    '''</summary>
    Protected WithEvents hdfIndexList As Global.System.Web.UI.WebControls.HiddenField

    '''<summary>
    '''lbDocumentName control.
    '''</summary>
    Protected WithEvents lbDocumentName As Global.System.Web.UI.WebControls.Label

    '''<summary>
    '''lb1 control.
    '''</summary>
    Protected WithEvents lb1 As Global.System.Web.UI.WebControls.Label

    '''<summary>
    '''lbDocumentStatus control.
    '''</summary>
    Protected WithEvents lbDocumentStatus As Global.System.Web.UI.WebControls.Label

    '''<summary>
    '''lb2 control.
    '''</summary>
    Protected WithEvents lb2 As Global.System.Web.UI.WebControls.Label

    '''<summary>
    '''lbDocumentNumber control.
    '''</summary>
    Protected WithEvents lbDocumentNumber As Global.System.Web.UI.WebControls.Label

    '''<summary>
    '''lb3 control.
    '''</summary>
    Protected WithEvents lb3 As Global.System.Web.UI.WebControls.Label

    '''<summary>
    '''ddlInv control.
    '''</summary>
    Protected WithEvents ddlInv As Global.System.Web.UI.WebControls.DropDownList

    '''<summary>
    '''RequiredFieldValidator1 control.
    '''</summary>
    Protected WithEvents RequiredFieldValidator1 As Global.System.Web.UI.WebControls.RequiredFieldValidator

    '''<summary>
    '''lb6 control.
    '''</summary>
    Protected WithEvents lb6 As Global.System.Web.UI.WebControls.Label

    '''<summary>
    '''txtInvoice control.
    '''</summary>
    Protected WithEvents txtInvoice As Global.System.Web.UI.WebControls.TextBox

    '''<summary>
    '''lb4 control.
    '''</summary>
    Protected WithEvents lb4 As Global.System.Web.UI.WebControls.Label

    '''<summary>
    '''ddlToInv control.
    '''</summary>
    Protected WithEvents ddlToInv As Global.System.Web.UI.WebControls.DropDownList

    '''<summary>
    '''RequiredFieldValidator2 control.
    '''</summary>
    Protected WithEvents RequiredFieldValidator2 As Global.System.Web.UI.WebControls.RequiredFieldValidator

    '''<summary>
    '''lb8 control.
    '''</summary>
    Protected WithEvents lb8 As Global.System.Web.UI.WebControls.Label

    '''<summary>
    '''RdoDues_DdlDay control.
    '''</summary>
    Protected WithEvents RdoDues_DdlDay As Global.System.Web.UI.WebControls.DropDownList

    '''<summary>
    '''RdoDues_DdlMonth control.
    '''</summary>
    Protected WithEvents RdoDues_DdlMonth As Global.System.Web.UI.WebControls.DropDownList

    '''<summary>
    '''RdoDues_DdlYear control.
    '''</summary>
    Protected WithEvents RdoDues_DdlYear As Global.System.Web.UI.WebControls.DropDownList

    '''<summary>
    '''lb5 control.
    '''</summary>
    Protected WithEvents lb5 As Global.System.Web.UI.WebControls.Label

    '''<summary>
    '''RdoDocs_DdlDay control.
    '''</summary>
    Protected WithEvents RdoDocs_DdlDay As Global.System.Web.UI.WebControls.DropDownList

    '''<summary>
    '''RdoDocs_DdlMonth control.
    '''</summary>
    Protected WithEvents RdoDocs_DdlMonth As Global.System.Web.UI.WebControls.DropDownList

    '''<summary>
    '''RdoDocs_DdlYear control.
    '''</summary>
    Protected WithEvents RdoDocs_DdlYear As Global.System.Web.UI.WebControls.DropDownList

    '''<summary>
    '''lb7 control.
    '''</summary>
    Protected WithEvents lb7 As Global.System.Web.UI.WebControls.Label

    '''<summary>
    '''txtNote control.
    '''</summary>
    Protected WithEvents txtNote As Global.System.Web.UI.WebControls.TextBox

    '''<summary>
    '''chk control.
    '''</summary>
    Protected WithEvents chk As Global.System.Web.UI.HtmlControls.HtmlGenericControl

    '''<summary>
    '''lh1 control.
    '''</summary>
    Protected WithEvents lh1 As Global.System.Web.UI.WebControls.Label

    '''<summary>
    '''lh2 control.
    '''</summary>
    Protected WithEvents lh2 As Global.System.Web.UI.WebControls.Label

    '''<summary>
    '''lh99 control.
    '''</summary>
    Protected WithEvents lh99 As Global.System.Web.UI.WebControls.Label

    '''<summary>
    '''lh3 control.
    '''</summary>
    Protected WithEvents lh3 As Global.System.Web.UI.WebControls.Label

    '''<summary>
    '''lh5 control.
    '''</summary>
    Protected WithEvents lh5 As Global.System.Web.UI.WebControls.Label

    '''<summary>
    '''lh4 control.
    '''</summary>
    Protected WithEvents lh4 As Global.System.Web.UI.WebControls.Label

    '''<summary>
    '''lh6 control.
    '''</summary>
    Protected WithEvents lh6 As Global.System.Web.UI.WebControls.Label

    '''<summary>
    '''lh7 control.
    '''</summary>
    Protected WithEvents lh7 As Global.System.Web.UI.WebControls.Label

    '''<summary>
    '''lh8 control.
    '''</summary>
    Protected WithEvents lh8 As Global.System.Web.UI.WebControls.Label

    '''<summary>
    '''tr1 control.
    '''</summary>
    Protected WithEvents tr1 As Global.System.Web.UI.WebControls.Label

    '''<summary>
    '''btnDelete control.
    '''</summary>
    Protected WithEvents btnDelete As Global.System.Web.UI.HtmlControls.HtmlButton

    '''<summary>
    '''btnCancelMaterial control.
    '''</summary>
    Protected WithEvents btnCancelMaterial As Global.System.Web.UI.HtmlControls.HtmlButton

    '''<summary>
    '''txtCode control.
    '''</summary>
    Protected WithEvents txtCode As Global.System.Web.UI.WebControls.TextBox

    '''<summary>
    '''btnSearchMaterial control.
    '''</summary>
    Protected WithEvents btnSearchMaterial As Global.System.Web.UI.HtmlControls.HtmlButton

    '''<summary>
    '''lbMaterialName control.
    '''</summary>
    Protected WithEvents lbMaterialName As Global.System.Web.UI.WebControls.Label

    '''<summary>
    '''lbMaterialStock control.
    '''</summary>
    Protected WithEvents lbMaterialStock As Global.System.Web.UI.WebControls.Label

    '''<summary>
    '''txtAmount control.
    '''</summary>
    Protected WithEvents txtAmount As Global.System.Web.UI.WebControls.TextBox

    '''<summary>
    '''ddlUnit control.
    '''</summary>
    Protected WithEvents ddlUnit As Global.System.Web.UI.WebControls.DropDownList

    '''<summary>
    '''txtPricePerUnit control.
    '''</summary>
    Protected WithEvents txtPricePerUnit As Global.System.Web.UI.WebControls.TextBox

    '''<summary>
    '''txtDiscount control.
    '''</summary>
    Protected WithEvents txtDiscount As Global.System.Web.UI.WebControls.TextBox

    '''<summary>
    '''ddlDiscount control.
    '''</summary>
    Protected WithEvents ddlDiscount As Global.System.Web.UI.WebControls.DropDownList

    '''<summary>
    '''ddlVAT control.
    '''</summary>
    Protected WithEvents ddlVAT As Global.System.Web.UI.WebControls.DropDownList

    '''<summary>
    '''lbTotal control.
    '''</summary>
    Protected WithEvents lbTotal As Global.System.Web.UI.WebControls.Label

    '''<summary>
    '''btnSaveMaterial control.
    '''</summary>
    Protected WithEvents btnSaveMaterial As Global.System.Web.UI.HtmlControls.HtmlButton

    '''<summary>
    '''hdfMaterialID control.
    '''</summary>
    Protected WithEvents hdfMaterialID As Global.System.Web.UI.WebControls.HiddenField

    '''<summary>
    '''hdfMaterialUnitID control.
    '''</summary>
    Protected WithEvents hdfMaterialUnitID As Global.System.Web.UI.WebControls.HiddenField

    '''<summary>
    '''hdfDocDetailID control.
    '''</summary>
    Protected WithEvents hdfDocDetailID As Global.System.Web.UI.WebControls.HiddenField

    '''<summary>
    '''hdfStockOnHand control.
    '''</summary>
    Protected WithEvents hdfStockOnHand As Global.System.Web.UI.WebControls.HiddenField

    '''<summary>
    '''trEdit control.
    '''</summary>
    Protected WithEvents trEdit As Global.System.Web.UI.HtmlControls.HtmlTableRow

    '''<summary>
    '''tr2 control.
    '''</summary>
    Protected WithEvents tr2 As Global.System.Web.UI.WebControls.Label

    '''<summary>
    '''lf1 control.
    '''</summary>
    Protected WithEvents lf1 As Global.System.Web.UI.WebControls.Label

    '''<summary>
    '''lbSubTotal control.
    '''</summary>
    Protected WithEvents lbSubTotal As Global.System.Web.UI.WebControls.Label

    '''<summary>
    '''lf2 control.
    '''</summary>
    Protected WithEvents lf2 As Global.System.Web.UI.WebControls.Label

    '''<summary>
    '''lbDiscount control.
    '''</summary>
    Protected WithEvents lbDiscount As Global.System.Web.UI.WebControls.Label

    '''<summary>
    '''lf3 control.
    '''</summary>
    Protected WithEvents lf3 As Global.System.Web.UI.WebControls.Label

    '''<summary>
    '''lbNetPrice control.
    '''</summary>
    Protected WithEvents lbNetPrice As Global.System.Web.UI.WebControls.Label

    '''<summary>
    '''lf4 control.
    '''</summary>
    Protected WithEvents lf4 As Global.System.Web.UI.WebControls.Label

    '''<summary>
    '''lbTotalVAT control.
    '''</summary>
    Protected WithEvents lbTotalVAT As Global.System.Web.UI.WebControls.Label

    '''<summary>
    '''lf5 control.
    '''</summary>
    Protected WithEvents lf5 As Global.System.Web.UI.WebControls.Label

    '''<summary>
    '''lbGrandTotal control.
    '''</summary>
    Protected WithEvents lbGrandTotal As Global.System.Web.UI.WebControls.Label

    '''<summary>
    '''ft control.
    '''</summary>
    Protected WithEvents ft As Global.System.Web.UI.WebControls.Label

    '''<summary>
    '''responseText control.
    '''</summary>
    Protected WithEvents responseText As Global.System.Web.UI.HtmlControls.HtmlGenericControl

    '''<summary>
    '''msgResponse control.
    '''</summary>
    Protected WithEvents msgResponse As Global.System.Web.UI.WebControls.Label

    '''<summary>
    '''Footer1 control.
    '''</summary>
    Protected WithEvents Footer1 As Global.UserControl_Footer

    '''<summary>
    '''form1 control.
    '''</summary>
    Protected WithEvents form1 As Global.System.Web.UI.HtmlControls.HtmlForm

End Class
