// Stand-in for System.DirectoryServices.AccountManagement (a Windows sign-in service that Mono
// lacks). It holds only what the launcher calls: UserPrincipal.Current and its Name, which here
// is the current OS user's name. Used only where the real assembly is missing (tests under Mono).
namespace System.DirectoryServices.AccountManagement
{
    public abstract class Principal
    {
        public string Name { get; protected set; }
    }

    public abstract class AuthenticablePrincipal : Principal
    {
    }

    public class UserPrincipal : AuthenticablePrincipal
    {
        public static UserPrincipal Current => new UserPrincipal { Name = Environment.UserName };
    }
}
