/*
 * Exposes a hub's crosses, sources and targets, each with a matching add method; Sources and
 * Targets are plain Lists.
 */
using System.Collections.Generic;

namespace SocialHubLibrary
{
    public interface IHub
    {
        CrossList Crosses { get; }

        List<ISource> Sources { get; }

        List<ITarget> Targets { get; }

        void AddCross(Cross c);
        
        void AddSource(ISource s);

        void AddTarget(ITarget t);
    }
}
