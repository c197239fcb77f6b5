/*
 * Binds a panel to an ITarget that it can test and return.
 */
namespace SocialHubLibrary
{
    public interface ITargetPanel
    {
        void SetTarget(ITarget source);

        bool Test();

        ITarget GetTarget();
    }
}
