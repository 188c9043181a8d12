/*
 * Declares the fp.Models class ProjectRepository, which has no members yet.
 */
namespace fp.Models
{
    using System.Web;
    public class ProjectRepository
    {


    }
}
