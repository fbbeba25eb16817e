using System.ComponentModel;
using System.Data;
using System.Web;
using System.Web.Services;
using System.Web.Services.Protocols;

using DAL;

namespace WebServiceInterface
{
	/// <summary>
	/// The XML namespace qualifies the SOAP messages and WSDL; changing it breaks generated client
	/// proxies.
	/// </summary>
	[WebService(Namespace="http://tempuri.org/")]
    public class _Deleted : System.Web.Services.WebService
    {
		public _Deleted()
		{
			//CODEGEN: This call is required by the ASP.NET Web Services Designer
			InitializeComponent();
		}

		#region Component Designer generated code
		
		//Required by the Web Services Designer 
		private IContainer components = null;
				
		/// <summary>
		/// Required method for Designer support - do not modify
		/// the contents of this method with the code editor.
		/// </summary>
		private void InitializeComponent()
		{
            this.components = new System.ComponentModel.Container();
		}

		/// <summary>
		/// Overrides the base Dispose without calling it, so the components container is never
		/// disposed here.
		/// </summary>
		protected override void Dispose( bool disposing )
		{
		}
		#endregion

        [WebMethod]
        public dsProducts ProductList() {
            // Exposes the same catalogue call as the Products service, returning the full
            // dsProducts set.
            return dbProducts.Select();
        }


    }
}
