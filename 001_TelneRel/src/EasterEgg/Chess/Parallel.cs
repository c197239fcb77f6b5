/*
 * Runs an action over each element of a sequence on several thread-pool workers at once and blocks
 * until all finish. ForEach starts up to NumberOfParallelTasks workers through asynchronous
 * delegate calls, each given one element; every worker then keeps taking the next element from the
 * single shared enumerator under a lock until it runs out. A static counter, reset on each call,
 * passes each element's position to the action.
 */
namespace TelneRel.EasterEgg.Chess
{
    #region using directives

    using System;
    using System.Collections.Generic;
    using System.Threading;

    #endregion using directives

    class Parallel
    {
        #region Delegates

        private delegate void InvokeAsync<T>(IEnumerator<T> enumerator, Action<T, int> action, T item, Object syncRoot, Int32 cpu, Int32 i);

        #endregion Delegates

        #region Variables

        /// <summary>
        /// Worker count, defaulting to the processor count; at zero ForEach starts no worker and
        /// never calls the action.
        /// </summary>
        public static int NumberOfParallelTasks;
        private static int index;

        #endregion Variables

        #region Constructors

        static Parallel()
        {
            index = -1;
            NumberOfParallelTasks = Environment.ProcessorCount;
        }

        #endregion Constructors

        #region Functions

        public static void ForEach<T>(IEnumerable<T> enumerable, Action<T, int> action)
        {
            Object syncRoot = new object();
            index = -1;
            if (enumerable == null)
            {
                return;
            }

            IEnumerator<T> enumerator = enumerable.GetEnumerator();
            InvokeAsync<T> invokeAction = new InvokeAsync<T>(Parallel.InvokeAction);

            T[] item = new T[Parallel.NumberOfParallelTasks];
            List<IAsyncResult> asyncResults = new List<IAsyncResult>(Parallel.NumberOfParallelTasks);
            // With fewer elements than slots, for example 3 elements and 4 slots, the last pass
            // finds MoveNext false and starts nothing, so 3 workers run with positions 0, 1 and 2.
            for (int cpu = 0; cpu < Parallel.NumberOfParallelTasks; cpu++)
            {
                bool hasItems;
                int itemIndex = 0;
                lock (syncRoot)
                {
                    hasItems = enumerator.MoveNext();
                    if (hasItems)
                        item[cpu] = enumerator.Current;
                    index++;
                    itemIndex = index;
                }

                if (hasItems)
                {
                    // Start work.
                    IAsyncResult result = invokeAction.BeginInvoke(enumerator, action, item[cpu], syncRoot, cpu, itemIndex, null, null);
                    asyncResults.Add(result);
                }
            }

            // Wait 'til everybody is finished (Join).
            foreach (IAsyncResult result in asyncResults)
            {
                // EndInvoke after the wait also rethrows any exception a worker's action raised.
                result.AsyncWaitHandle.WaitOne();
                invokeAction.EndInvoke(result);
            }
        }

        private static void InvokeAction<T>(IEnumerator<T> enumerator, Action<T, int> action, T item, Object syncRoot, Int32 cpu, Int32 i)
        {
            // A thread's name can be set only once and pool threads are reused, so only an unnamed
            // thread is named.
            if (String.IsNullOrEmpty(Thread.CurrentThread.Name))
                Thread.CurrentThread.Name = String.Format("Parallel.ForEach Worker Thread No:{0}", cpu);

            // Run 'til the end.
            bool hasItems = true;
            while (hasItems)
            {
                // Do the work.
                action(item, i);
                // Taking the next element and its position together under the lock hands each
                // element to exactly one worker with a matching position.
                lock (syncRoot)
                {
                    hasItems = enumerator.MoveNext();
                    if (hasItems)
                        item = enumerator.Current;
                    index++;
                    i = index;
                }
            }
        }

        #endregion Functions
    }
}
