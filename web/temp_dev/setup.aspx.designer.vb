Partial Public Class temp_dev_setup

    '''<summary>
    '''Control lbl_directSetup.
    '''</summary>
    '''<remarks>
    '''Auto-generated field.
    '''To modify move field declaration from designer file to code-behind file.
    '''</remarks>
    Protected WithEvents lbl_directSetup As Global.System.Web.UI.WebControls.Label

    '''<summary>
    '''Control dd_directSetupTemplates.
    '''</summary>
    '''<remarks>
    '''Auto-generated field.
    '''To modify move field declaration from designer file to code-behind file.
    '''</remarks>
    Protected WithEvents dd_directSetupTemplates As Global.System.Web.UI.WebControls.DropDownList

    '''<summary>
    '''Control btn_directSetupEXE.
    '''</summary>
    '''<remarks>
    '''Auto-generated field.
    '''To modify move field declaration from designer file to code-behind file.
    '''</remarks>
    Protected WithEvents btn_directSetupEXE As Global.System.Web.UI.WebControls.ImageButton

    '''<summary>
    '''Control btn_directSetupMSI.
    '''</summary>
    '''<remarks>
    '''Auto-generated field.
    '''To modify move field declaration from designer file to code-behind file.
    '''</remarks>
    Protected WithEvents btn_directSetupMSI As Global.System.Web.UI.WebControls.ImageButton

    '''<summary>
    '''Control val_versionInfo.
    '''</summary>
    '''<remarks>
    '''Auto-generated field.
    '''To modify move field declaration from designer file to code-behind file.
    '''</remarks>
    Protected WithEvents val_versionInfo As Global.System.Web.UI.WebControls.Label

    '''<summary>
    '''Control lbl_builtIt.
    '''</summary>
    '''<remarks>
    '''Auto-generated field.
    '''To modify move field declaration from designer file to code-behind file.
    '''</remarks>
    Protected WithEvents lbl_builtIt As Global.System.Web.UI.WebControls.Label

    '''<summary>
    '''Control btn_buildIt.
    '''</summary>
    '''<remarks>
    '''Auto-generated field.
    '''To modify move field declaration from designer file to code-behind file.
    '''</remarks>
    Protected WithEvents btn_buildIt As Global.System.Web.UI.WebControls.ImageButton

    '''<summary>
    '''Control div_permalinksText.
    '''</summary>
    '''<remarks>
    '''Auto-generated field.
    '''To modify move field declaration from designer file to code-behind file.
    '''</remarks>
    Protected WithEvents div_permalinksText As Global.System.Web.UI.HtmlControls.HtmlGenericControl

    '''<summary>
    '''Control div_permalink_exe.
    '''</summary>
    '''<remarks>
    '''Auto-generated field.
    '''To modify move field declaration from designer file to code-behind file.
    '''</remarks>
    Protected WithEvents div_permalink_exe As Global.System.Web.UI.HtmlControls.HtmlGenericControl

    '''<summary>
    '''Control div_permalink_msi.
    '''</summary>
    '''<remarks>
    '''Auto-generated field.
    '''To modify move field declaration from designer file to code-behind file.
    '''</remarks>
    Protected WithEvents div_permalink_msi As Global.System.Web.UI.HtmlControls.HtmlGenericControl

    '''<summary>
    '''Control form1.
    '''</summary>
    '''<remarks>
    '''Auto-generated field.
    '''To modify move field declaration from designer file to code-behind file.
    '''</remarks>
    Protected WithEvents form1 As Global.System.Web.UI.HtmlControls.HtmlForm
End Class
