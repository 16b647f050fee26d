/*
 * Plain data holder for one product's id, name, category, codes, decimal price and stock, and a
 * paused flag, with no logic.
 */
namespace Models
{
    public class ProductDTO
    {
        public string id { get; set; }
        public string name { get; set; }
        public string category_name { get; set; }
        public string external_code { get; set; }
        public string ean { get; set; }
        public decimal price { get; set; }
        public bool paused { get; set; }
        public decimal stock { get; set; }
    }


}
