/*
 * Reply from the OAuth endpoint. Resource becomes the base of every Web API URL, and Access_token
 * goes into the Bearer header.
 */
namespace DynamicsLibrary.Models
{
    internal class Token
    {
        public string Resource { get; set; }
        public string Access_token { get; set; }
    }
}
