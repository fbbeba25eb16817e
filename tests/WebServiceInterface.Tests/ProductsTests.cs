using System;
using System.IO;
using System.Linq;
using System.Net.Http;
using System.Text;
using System.Text.RegularExpressions;
using System.Threading.Tasks;
using System.Xml.Linq;
using Xunit;

namespace WebServiceInterface.Tests
{
    public class ProductsTests
    {
        [Fact]
        public async Task ProductListReturnsTheCatalogue()
        {
            StringContent call = new StringContent(
                "<soap:Envelope xmlns:soap=\"http://schemas.xmlsoap.org/soap/envelope/\"><soap:Body>" +
                "<ProductList xmlns=\"http://tempuri.org/\" /></soap:Body></soap:Envelope>",
                Encoding.UTF8, "text/xml");
            call.Headers.Add("SOAPAction", "\"http://tempuri.org/ProductList\"");
            HttpResponseMessage response = await new HttpClient().PostAsync("http://127.0.0.1:8084/Products.asmx", call);
            XDocument answer = XDocument.Parse(await response.Content.ReadAsStringAsync());

            // The rows that db/Northwind.sql inserts into Products: (id, 'name', price).
            string script = File.ReadAllText(Path.Combine(AppDomain.CurrentDomain.BaseDirectory, "../../../../../db/Northwind.sql"));
            string inserts = script.Substring(script.IndexOf("INSERT INTO Products"));
            // Takes each (id, 'name', price) tuple before the first GO after the inserts and turns
            // doubled quotes back into one; prices go through double.Parse on both sides, so a
            // script value of 18.00 matches a reply of 18.
            var expected = Regex.Matches(inserts.Substring(0, inserts.IndexOf("GO")), @"\((\d+), '((?:[^']|'')*)', ([\d.]+)\)")
                .Cast<Match>().Select(m => m.Groups[1].Value + " " + m.Groups[2].Value.Replace("''", "'") + " " + double.Parse(m.Groups[3].Value));
            var products = answer.Descendants("Products")
                .Select(p => p.Element("ProductID").Value + " " + p.Element("ProductName").Value + " " + double.Parse(p.Element("UnitPrice").Value));
            // Comparing the two sequences also checks that the rows come back in the same order
            // and that none are missing or extra.
            Assert.Equal(expected, products);
        }
    }
}
