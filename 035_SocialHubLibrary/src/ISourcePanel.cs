/*
 * Binds a panel to an ISource that it can test and return.
 */
namespace SocialHubLibrary
{
    public interface ISourcePanel
    {
        void SetSource(ISource source);

        bool Test();

        ISource GetSource();
    }
}
