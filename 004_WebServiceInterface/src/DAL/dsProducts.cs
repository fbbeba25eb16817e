using System.Data;

namespace DAL
{
    /// <summary>
    /// The product catalogue as the Products service returns it: one Products table.
    /// </summary>
    public class dsProducts : DataSet
    {
        public dsProducts()
        {
            DataSetName = "dsProducts";
            Tables.Add("Products");
        }
    }
}
