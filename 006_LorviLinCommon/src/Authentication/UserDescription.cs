/*
 * Holds a user name, set through the constructor or the setter.
 */
namespace LorviLin.Common.Authentication
{
    public class UserDescription
    {
        public string UserName { get; set; }

        public UserDescription(string userName)
        {
            UserName = userName;
        }
    }
}
