Partial Public Class IndentPrint

    '''<summary>
    '''spTitle control.
    '''</summary>
    Protected WithEvents spTitle As Global.System.Web.UI.HtmlControls.HtmlGenericControl

    '''<summary>
    '''title control.
    '''</summary>
    Protected WithEvents title As Global.System.Web.UI.HtmlControls.HtmlGenericControl

    '''<summary>
    '''imgDotMatrix control.
    '''</summary>
    Protected WithEvents imgDotMatrix As Global.System.Web.UI.HtmlControls.HtmlImage

    '''<summary>
    '''hfopcslno control.
    '''</summary>
    Protected WithEvents hfopcslno As Global.System.Web.UI.HtmlControls.HtmlInputHidden

    '''<summary>
    '''hidPatientIDOPB control.
    '''</summary>
    Protected WithEvents hidPatientIDOPB As Global.System.Web.UI.HtmlControls.HtmlInputHidden

    '''<summary>
    '''btPrint control.
    '''</summary>
    Protected WithEvents btPrint As Global.System.Web.UI.HtmlControls.HtmlInputButton

    '''<summary>
    '''PrintAreaDiv control.
    '''</summary>
    Protected WithEvents PrintAreaDiv As Global.System.Web.UI.HtmlControls.HtmlGenericControl

    '''<summary>
    '''hdncurrency control.
    '''</summary>
    Protected WithEvents hdncurrency As Global.System.Web.UI.HtmlControls.HtmlInputHidden

    '''<summary>
    '''hdnSession control.
    '''</summary>
    Protected WithEvents hdnSession As Global.System.Web.UI.HtmlControls.HtmlInputHidden

    '''<summary>
    '''hidNewChildptno control.
    '''</summary>
    Protected WithEvents hidNewChildptno As Global.System.Web.UI.HtmlControls.HtmlInputHidden

    '''<summary>
    '''hidChildPatientAge control.
    '''</summary>
    Protected WithEvents hidChildPatientAge As Global.System.Web.UI.HtmlControls.HtmlInputHidden

    '''<summary>
    '''DivNoContent control.
    '''</summary>
    Protected WithEvents DivNoContent As Global.System.Web.UI.HtmlControls.HtmlGenericControl

    '''<summary>
    '''PGBorder control.
    '''</summary>
    Protected WithEvents PGBorder As Global.System.Web.UI.HtmlControls.HtmlGenericControl

    '''<summary>
    '''frmPrintPreview control.
    '''</summary>
    Protected WithEvents frmPrintPreview As Global.System.Web.UI.HtmlControls.HtmlForm

End Class
