/*
 * Describes a nested object graph with plain auto-properties and no logic. A Root holds a list of
 * Last entries, and each Last carries one Store and a list of CartIten lines. The Store lists its
 * PaymentMethod entries, and each CartIten points to an Item whose Complemento groups hold
 * Complement add-ons. Many amounts are strings and several fields are typed object, so callers
 * must convert them before doing arithmetic or reading their contents.
 */
using System.Collections.Generic;

namespace Models.Robo
{
    /// <summary>
    /// current and store are typed object, so any value can sit there and a caller must cast or
    /// inspect it before use; last has no initializer and stays null until set.
    /// </summary>
    public class Root
    {
        public object current { get; set; }
        public List<Last> last { get; set; }
        public object store { get; set; }
    }

    /// <summary>
    /// Amounts such as total, fee_total, discount_value, tax_value and points_total are strings, so
    /// adding two entries needs a parse first: "10.50" and "4.50" give 15.00 only after conversion
    /// to decimal.
    /// </summary>
    public class Last
    {
        public int id { get; set; }
        public int client_id { get; set; }
        public int origin { get; set; }
        public int store_id { get; set; }
        /// <summary>
        /// payment is a string while payment_id is an int; they are separate fields and nothing
        /// here keeps them in step.
        /// </summary>
        public string payment { get; set; }
        public string change { get; set; }
        public object address { get; set; }
        public object observation { get; set; }
        public object variable_fee_id { get; set; }
        public string fee_name { get; set; }
        public object reference { get; set; }
        public string delivery_method { get; set; }
        public object source { get; set; }
        public int status { get; set; }
        public string created_at { get; set; }
        public string updated_at { get; set; }
        public object discount_id { get; set; }
        public string discount_value { get; set; }
        public string total { get; set; }
        public string fee_total { get; set; }
        public string points_total { get; set; }
        public object number { get; set; }
        public object driver_id { get; set; }
        public object pickup_time { get; set; }
        public object zipcode { get; set; }
        public object table_number { get; set; }
        public string table_open { get; set; }
        public string tax_value { get; set; }
        public string created_date { get; set; }
        public string created_only_date { get; set; }
        public int payment_id { get; set; }
        public Store store { get; set; }
        /// <summary>
        /// cart_itens has no initializer, so a Last built in code holds null here rather than an
        /// empty list, and it needs a null check before iteration.
        /// </summary>
        public List<CartIten> cart_itens { get; set; }
    }

    public class PaymentMethod
    {
        public int id { get; set; }
        public string name { get; set; }
        public int order { get; set; }
    }

    /// <summary>
    /// wait_time is int?, so an absent value stays null and is distinct from 0, unlike last_update,
    /// which defaults to 0.
    /// </summary>
    public class Store
    {
        public int id { get; set; }
        public int user_id { get; set; }
        public string name { get; set; }
        public string phone { get; set; }
        public string address { get; set; }
        public string state { get; set; }
        public string city { get; set; }
        public string email { get; set; }
        public int type { get; set; }
        public object type_description { get; set; }
        public string fee_type { get; set; }
        public string status { get; set; }
        public string url { get; set; }
        public string logo { get; set; }
        public int discount { get; set; }
        public int max_discount_times { get; set; }
        public string whatsapp { get; set; }
        public int show_whatsapp { get; set; }
        public object facebook { get; set; }
        public string instagram { get; set; }
        public string created_at { get; set; }
        public string updated_at { get; set; }
        public object delivery_method { get; set; }
        public object public_message { get; set; }
        public string printer_name { get; set; }
        public int whatsapp_goal { get; set; }
        public int ask_cpf { get; set; }
        public int hidden_address { get; set; }
        public int loyalt_program { get; set; }
        public int minimum_order { get; set; }
        public int take_out { get; set; }
        public int client_bonus { get; set; }
        public object pixel_id { get; set; }
        public int is_open { get; set; }
        public int order_observations { get; set; }
        public object free_delivery { get; set; }
        public int? wait_time { get; set; }
        public int last_update { get; set; }
        public int ask_zipcode { get; set; }
        public int ask_take_out_time { get; set; }
        public int whatsappSent { get; set; }
        public List<object> rewards { get; set; }
        public bool has_update_to_read { get; set; }
        /// <summary>
        /// payment_methods and rewards both default to null until assigned.
        /// </summary>
        public List<PaymentMethod> payment_methods { get; set; }
    }

    /// <summary>
    /// min, max and order are plain ints with no checks between them, and complements defaults to
    /// null.
    /// </summary>
    public class Complemento
    {
        public int id { get; set; }
        public int store_id { get; set; }
        public string name { get; set; }
        public object description { get; set; }
        public int max { get; set; }
        public int min { get; set; }
        public int order { get; set; }
        public string created_at { get; set; }
        public string updated_at { get; set; }
        public object deleted_at { get; set; }
        public int is_pizza { get; set; }
        /// <summary>
        /// The add-ons of this group, each a Complement.
        /// </summary>
        public List<Complement> complements { get; set; }
    }

    /// <summary>
    /// Several ids are int?, so null differs from 0, while variation_id, flavor3 and
    /// cashier_store_id are object, so code reading flavor1, flavor2 and flavor3 must handle two
    /// different types.
    /// </summary>
    public class CartIten
    {
        public int id { get; set; }
        public int client_id { get; set; }
        public object cashier_store_id { get; set; }
        public int store_id { get; set; }
        public int order_id { get; set; }
        public int quantity { get; set; }
        public object variation_id { get; set; }
        public int? flavors { get; set; }
        public int? item_id { get; set; }
        public int? flavor1 { get; set; }
        public int? flavor2 { get; set; }
        public object flavor3 { get; set; }
        public int? size { get; set; }
        public int? massa_type_id { get; set; }
        public object observation { get; set; }
        public string created_at { get; set; }
        public string updated_at { get; set; }
        /// <summary>
        /// This line total is a string, like Last.total, so it must be parsed before any
        /// arithmetic.
        /// </summary>
        public string total { get; set; }
        public string points_total { get; set; }
        public Item item { get; set; }
    }
    /// <summary>
    /// One add-on that can be picked inside a Complemento group.
    /// </summary>
    public class Complement
    {
        public int id { get; set; }
        public int store_id { get; set; }
        public int complement_group_id { get; set; }
        public string name { get; set; }
        /// <summary>
        /// price is a string, as in Item, so add-on and item prices must be parsed before they can
        /// be added together.
        /// </summary>
        public string price { get; set; }
        public string created_at { get; set; }
        public string updated_at { get; set; }
        public object deleted_at { get; set; }
    }

    /// <summary>
    /// The catalogue item a cart line refers to, with its add-on groups.
    /// </summary>
    public class Item
    {
        public int id { get; set; }
        public int store_id { get; set; }
        public int category_id { get; set; }
        public string name { get; set; }
        public object description { get; set; }
        public string price { get; set; }
        public string created_at { get; set; }
        public string updated_at { get; set; }
        /// <summary>
        /// complementos defaults to null, so an item with no add-on groups may carry null here
        /// rather than an empty list.
        /// </summary>
        public List<Complemento> complementos { get; set; }
    }
}
