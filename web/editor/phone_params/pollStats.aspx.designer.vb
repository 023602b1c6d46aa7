Partial Public Class editor_phone_params_pollStats

    '''<summary>
    '''hid_SchemeGUID control.
    '''</summary>
    Protected WithEvents hid_SchemeGUID As Global.System.Web.UI.WebControls.HiddenField

    '''<summary>
    '''hid_ScreenWidth control.
    '''</summary>
    Protected WithEvents hid_ScreenWidth As Global.System.Web.UI.WebControls.HiddenField

    '''<summary>
    '''rChr_PollCount control.
    '''</summary>
    Protected WithEvents rChr_PollCount As Global.Telerik.Web.UI.RadChart

    '''<summary>
    '''lbl_maxLicenses control.
    '''</summary>
    Protected WithEvents lbl_maxLicenses As Global.System.Web.UI.WebControls.Label

    '''<summary>
    '''val_maxLicenses control.
    '''</summary>
    Protected WithEvents val_maxLicenses As Global.System.Web.UI.WebControls.Label

    '''<summary>
    '''lbl_period control.
    '''</summary>
    Protected WithEvents lbl_period As Global.System.Web.UI.WebControls.Label

    '''<summary>
    '''rad_period control.
    '''</summary>
    Protected WithEvents rad_period As Global.System.Web.UI.WebControls.RadioButtonList

    '''<summary>
    '''rGrid control.
    '''</summary>
    Protected WithEvents rGrid As Global.Telerik.Web.UI.RadGrid

    '''<summary>
    '''btn_export control.
    '''</summary>
    Protected WithEvents btn_export As Global.System.Web.UI.WebControls.ImageButton

    '''<summary>
    '''timer01 control.
    '''</summary>
    Protected WithEvents timer01 As Global.System.Web.UI.Timer
End Class
