/*
 * Holds a name and two nine-element arrays, Pedidos of ints and Valor of decimals, allocated
 * zero-filled at construction.
 */
namespace Models.Robo
{
    public class Pagamento
    {
        public string Nome { get; set; }
        public int[] Pedidos { get; set; } = new int[9];
        public decimal[] Valor { get; set; } = new decimal[9];
    }
}
