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
    public partial class Products
    {
		//Required by the Web Services Designer 
		private IContainer components = null;
    }
}
