namespace DalvoVex.NamedUser
{
    /// <summary>
    /// Gives the bearer token for the named-user server calls and renews it after a 401; the library's caller implements it.
    /// </summary>
    public interface ITokenHandler
    {
        string GetToken();
        bool RefreshToken();
    }
}
