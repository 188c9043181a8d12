/*
 * Entity row holding a name, phone number, email and comment, kept in Contacts.
 */
namespace fp.Models
{
    public class Contact
    {
        public int Id { get; set; }
        public string Name { get; set; }
        public string PhoneNumber { get; set; }
        public string Email { get; set; }
        public string Comment { get; set; }
    }
}
