using System.Data.SqlClient;

namespace DAL
{
    /// <summary>
    /// Reads the catalogue from the Northwind database on localhost.
    /// </summary>
    public class dbProducts
    {
        public static dsProducts Select()
        {
            dsProducts products = new dsProducts();
            SqlDataAdapter adapter = new SqlDataAdapter("SELECT * FROM Products",
                "Data Source=localhost;Initial Catalog=Northwind;UID=sa;PWD=;");
            // Fill opens and closes the connection itself.
            adapter.Fill(products, "Products");
            return products;
        }
    }
}
