namespace UserAuthentication
{
    using System.Collections.Generic;

    /// <summary>Checks a user's password.</summary>
    public interface IAuthentication
    {
        bool ValidateUser(AuthenticationEntry authEntry, string inputPassword);
    }

    /// <summary>Users of this program, whose passwords are kept as hashes.</summary>
    public interface ILocalAuthentication : IAuthentication
    {
        string EncryptPassword(string password);
    }

    /// <summary>Users and groups of a directory domain.</summary>
    public interface IDomainAuthentication : IAuthentication
    {
        bool ComputerJoinedDomain { get; }

        List<string> GetUserGroupsList();

        List<string> GetUserGroupsList(string domainName, string username, string password);

        List<string> GetUserNamesList();

        List<string> GetUserNamesList(List<string> groupNames);

        void SetDomainName(string domainName);
    }
}
