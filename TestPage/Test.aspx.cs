/*
 * ASP.NET Web Forms page whose constructor attaches Page_Load to the Load event; the handler is
 * empty, so loading adds no behavior.
 */
using System;
using System.Web;
using System.Web.Security;
using System.Web.UI;
using System.Web.UI.HtmlControls;
using System.Web.UI.WebControls;
using System.Web.UI.WebControls.WebParts;

public class Test : Page
{
    /// <summary>
    /// Assigned by the page framework from the markup control whose ID matches.
    /// </summary>
    protected HtmlForm form1;
    protected HtmlGenericControl divMainContainer;

    public Test()
    {
        this.Load += new EventHandler(Page_Load);
    }

    #region Events

    protected void Page_Load(object sender, EventArgs e)
    {
    }

    #endregion
}
