using System.ComponentModel;
using System.Data;
using System.Web;
using System.Web.Services;
using System.Web.Services.Protocols;

using DAL;

namespace WebServiceInterface
{
    public partial class Products : System.Web.Services.WebService
    {
        public Products()
        {
            //CODEGEN: This call is required by the ASP.NET Web Services Designer
            InitializeComponent();
        }

        // Component Designer generated code

        /// <summary>
        /// Required method for Designer support - do not modify
        /// the contents of this method with the code editor.
        /// </summary>
        private void InitializeComponent() {
            this.components = new System.ComponentModel.Container();
        }

        /// <summary>
        /// Overrides the base Dispose without calling it, so base cleanup does not run here.
        /// </summary>
        protected override void Dispose(bool disposing)
        {
        }
        
        /// <summary>
        /// WebMethod exposes this over SOAP; the returned dsProducts is serialized as XML for
        /// callers.
        /// </summary>
        [WebMethod]
        public dsProducts ProductList() {
            // Returns the whole catalogue on each call, with no paging or filtering.
            return dbProducts.Select();
        }
    }
}
