/*
 * Maps COM DWriteEngine2Events onto a .NET Update event through a connection point found on the
 * object passed to the constructor. Adding a handler wraps it in a sink helper, advises it and
 * stores the helper with its cookie in a table. Removal looks the handler up there before calling
 * Unadvise. Cleanup, run by Dispose or the finalizer, unadvises all stored sinks, empties the
 * table and releases the connection point.
 */
namespace TelneRel.Burn.IMAPI2.Interop{
	using System;
	using System.Runtime.InteropServices;
	using System.Runtime.InteropServices.ComTypes;
	using System.Collections;
	[ClassInterface(ClassInterfaceType.None)]
	internal sealed class DWriteEngine2_EventProvider : DWriteEngine2_Event, IDisposable
	{
		private Hashtable m_aEventSinkHelpers = new Hashtable();
		private IConnectionPoint m_connectionPoint = null;

		public DWriteEngine2_EventProvider(object pointContainer)
		{
			lock(this)
			{
				Guid aGuid = typeof(DWriteEngine2Events).GUID;
				IConnectionPointContainer aCPC = 
					pointContainer as IConnectionPointContainer;

				aCPC.FindConnectionPoint(ref aGuid, out m_connectionPoint);
			}
		}
		public event DWriteEngine2_EventHandler Update
		{
			add
			{
				lock(this)
				{
					DWriteEngine2_SinkHelper aSinkHelper = 
						new DWriteEngine2_SinkHelper(value);

					int nCookie;
					m_connectionPoint.Advise(aSinkHelper, out nCookie);
					aSinkHelper.Cookie = nCookie;
					// The Advise cookie stored on the helper is what Unadvise needs later.
					m_aEventSinkHelpers.Add(aSinkHelper.UpdateDelegate, aSinkHelper);
				}
			}

			remove
			{
				lock(this)
				{
					DWriteEngine2_SinkHelper aSinkHelper = 
						m_aEventSinkHelpers[value] as DWriteEngine2_SinkHelper;

					if(aSinkHelper != null)
					{
						m_connectionPoint.Unadvise(aSinkHelper.Cookie);
						m_aEventSinkHelpers.Remove(aSinkHelper.UpdateDelegate);
					}
				}
			}
		}
		~DWriteEngine2_EventProvider()
		{
			Cleanup();
		}
		public void Dispose()
		{
			Cleanup();
			// Suppressing finalization stops the finalizer from running Cleanup again after the
			// connection point has been released.
			GC.SuppressFinalize(this);
		}
		private void Cleanup()
		{
			lock(this)
			{
				try
				{
					foreach(DWriteEngine2_SinkHelper aSinkHelper in m_aEventSinkHelpers.Values)
					{
						m_connectionPoint.Unadvise(aSinkHelper.Cookie);
					}
					m_aEventSinkHelpers.Clear();
					Marshal.ReleaseComObject(m_connectionPoint);
				}
				catch(System.Threading.SynchronizationLockException)
				{
					return;
				}
			}
		}
	}
}
