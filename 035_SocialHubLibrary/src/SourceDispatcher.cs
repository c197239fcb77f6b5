/*
 * Groups ISource objects by their runtime type, and on each Timer call it advances a per-type turn
 * so that at most one source of each type is ticked. Add and Remove keep each type's list free of
 * duplicate Guids. Timer then matches the running map to those lists, choosing the first source,
 * the next one after an idle source, or wrapping back to the first. It then calls Timer on each
 * chosen source that is not downloading. The same file holds a value type that formats the result
 * of a key lookup into one readable line.
 */
using System;
using System.Collections.Generic;
using System.Linq;
using System.Text;

#region "using libraries"
#endregion

namespace SocialHubLibrary
{
    public class SourceDispatcher : Dictionary<System.Type, List<ISource>>
    {
        /// <summary>
        /// Maps each source type to the source whose turn it currently is; only Timer chooses or
        /// replaces these entries.
        /// </summary>
        private Dictionary<System.Type, ISource> running;

        public SourceDispatcher()
            : base()
        {
            running = new Dictionary<Type, ISource>();
        }

        /// <summary>
        /// Matches by Guid rather than by reference, so a different instance with the same Guid
        /// removes the stored one. Returns true only if at least one entry was removed. The type's
        /// key stays even when its list becomes empty.
        /// </summary>
        public bool Remove(ISource s)
        {
            bool returnBool = false;

            if (s == null) //it can't be removed
                return returnBool;

            Type typeTemp = s.GetType();
            if (typeTemp == null) //it can't be removed
                return returnBool;

            if (!ContainsKey(typeTemp)) //it can't be removed
                return returnBool;

            List<ISource> listSourceTemp = this[typeTemp];

            if (listSourceTemp == null) //it can't be removed
                return returnBool;

            returnBool = listSourceTemp.RemoveAll(x => x.Guid.Equals(s.Guid)) > 0;
            listSourceTemp = null;
            typeTemp = null;

            return returnBool;
        }

        /// <summary>
        /// A source whose Guid is already listed under its type is ignored, so the first instance
        /// added wins; a type not yet seen gets a new one-element list.
        /// </summary>
        public void Add(ISource s)
        {
            if (s == null)
                return;

            Type typeTemp = s.GetType();
            if (typeTemp == null)
                return;

            if (ContainsKey(typeTemp))
            {                
                List<ISource> lst = this[typeTemp];
                if (lst == null)
                        return;

                if (!lst.Any(x => x.Guid.Equals(s.Guid)))
                {
                    lst.Add(s);
                    this[typeTemp] = lst;
                }
                lst = null;                
            }
            else
                Add(typeTemp, new List<ISource>() { s });
        }

        /// <summary>
        /// bForceTimer is passed unchanged to the Timer of each chosen source.
        /// </summary>
        public void Timer(bool bForceTimer)
        {
            if (Count == 0)
                return;

            if (running == null)
                return;

            //we judge below to see which source should run.
            foreach (var kv in this)
            {
                Type sourceType = kv.Key;
                if (sourceType == null)
                    continue;

                List<ISource> sources = kv.Value;
                if (sources == null)
                    continue;

                if (running.ContainsKey(sourceType))
                {
                    ISource current = running[sourceType];

                    // Once Remove has taken the current source out of its list, Contains no longer
                    // finds it. The turn then restarts at index 0, or the type leaves the running
                    // map when its list is empty.
                    if (current == null || !sources.Contains(current))
                    {
                        //The previous source is now not valid,
                        //so we destroy that and start over.
                        if (sources.Count > 0)
                            running[sourceType] = sources[0];
                        else
                            running.Remove(sourceType);
                    }
                    else
                    {
                        //the previous source was valid,
                        //so now we try for the next one
                        if (current != null && current.IsDownloading == false)
                        {
                            // With three sources and the current one at index 1, the turn moves to
                            // index 2; from index 2, the last, it wraps to index 0. A source that
                            // is still downloading keeps its turn.
                            int i = sources.IndexOf(current);
                            if (i >= 0 && i != (sources.Count - 1))
                                running[sourceType] = sources[i + 1];
                            else
                                running[sourceType] = sources[0]; //back to the first one
                        }
                    }
                }
                else
                {
                    //if it doesnt contains the key, then we start a new one
                    if (sources.Count > 0)
                        running.Add(sourceType, sources[0]);
                }
            }

            //then for each one, it makes the source run the timer.
            foreach (var runningSource in running.Values)
            {
                if (runningSource == null)
                    continue;
                if (runningSource.IsDownloading == false) //this is just to make sure it doesn't get run twice.
                    runningSource.Timer(bForceTimer);
            }
        }                       
    }

    /// <summary>
    /// Holds the result of a key lookup. ToString reports a missing key first, then a key that does
    /// not match, and builds the full description only for a match.
    /// </summary>
    public struct STRUCT_REFERENCE
    {
        public bool Match { get; set; }
        public string Reference { get; set; }
        public DateTime ExpiredDatetime { get; set; }

        public string Customer { get; set; }
        public string OrderNumber { get; set; }

        public string CodeKey { get; set; }

        public override string ToString()
        {
            if (string.IsNullOrEmpty(CodeKey))
                return "Key not found.";

            if (!Match)
                return "The key found is not correct. Code: " + CodeKey;

            StringBuilder re = new StringBuilder(Reference);

            // DateTime.MinValue, the default for an unset field, means no expiration, so that part
            // is left out. For example, Reference "R", OrderNumber "7", CodeKey "K" and no expiry
            // give "R - Order #: 7 - Code: K".
            if (ExpiredDatetime != DateTime.MinValue)
                re.Append(" - Expiration: ").Append(ExpiredDatetime.ToShortDateString());

            if (!string.IsNullOrEmpty(OrderNumber))
                re.Append(" - Order #: ").Append(OrderNumber);

            if (!string.IsNullOrEmpty(CodeKey))
                re.Append(" - Code: ").Append(CodeKey);

            if (!string.IsNullOrEmpty(Customer))
                re.Append(" - Customer: ").Append(Customer);

            return re.ToString();
        }       
    }
}
