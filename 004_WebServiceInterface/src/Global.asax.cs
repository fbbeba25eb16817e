using System;
using System.ComponentModel;
using System.Web;
using System.Web.SessionState;

namespace WebServiceInterface
{
	public partial class Global : System.Web.HttpApplication
	{
		//Required by the Component Designer
		private IContainer components = null;

		/// <summary>
		/// ASP.NET creates HttpApplication instances itself and may pool several, so this
		/// constructor can run more than once per application.
		/// </summary>
		public Global()
		{
			InitializeComponent();
		}

        #region Component Designer generated code

        /// <summary>
        /// Required method for Designer support - do not modify
        /// the contents of this method with the code editor.
        /// </summary>
        private void InitializeComponent()
        {
            this.components = new System.ComponentModel.Container();
        }

        #endregion

        /// <summary>
        /// Runs at the start of every request; left empty so requests pass through unchanged.
        /// </summary>
        public void Application_BeginRequest(Object sender, EventArgs e) {

        }

        public void Application_AuthenticateRequest(Object sender, EventArgs e) { 

        }

        /// <summary>
        /// Empty, so unhandled exceptions fall through to the default ASP.NET error handling.
        /// </summary>
        public void Application_Error(Object sender, EventArgs e) { 

        }


	}
}
