/*
 * Entity row with a name, optionally tied to a project by ProjectId.
 */
namespace fp.Models
{
    using System;

    public class Interior
    {
        public int Id { get; set; }
        public string Name { get; set; }
        public Nullable<int> ProjectId { get; set; }
    }
}
