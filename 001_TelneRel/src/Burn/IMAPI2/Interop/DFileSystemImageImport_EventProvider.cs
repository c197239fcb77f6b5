/*
 * Bridges the COM connection point for DFileSystemImageImportEvents to a .NET UpdateImport event.
 * The constructor finds the connection point on the given object. Each added handler is wrapped in
 * a sink helper, advised on that point and kept with its cookie in a table, which removal and
 * cleanup later pass to Unadvise. Dispose or the finalizer unadvises the remaining sinks and
 * releases the connection point.
 */
namespace TelneRel.Burn.IMAPI2.Interop{
	using System;
	using System.Runtime.InteropServices;
	using System.Runtime.InteropServices.ComTypes;
	using System.Collections;
	[ClassInterface(ClassInterfaceType.None)]
	internal sealed class DFileSystemImageImport_EventProvider : DFileSystemImageImport_Event, IDisposable
	{
		private Hashtable m_aEventSinkHelpers = new Hashtable();
		private IConnectionPoint m_connectionPoint = null;

		public DFileSystemImageImport_EventProvider(object pointContainer)
		{
			lock(this)
			{
				Guid aGuid = typeof(DFileSystemImageImportEvents).GUID;
				IConnectionPointContainer aCPC = 
					pointContainer as IConnectionPointContainer;

				// pointContainer must implement IConnectionPointContainer, or the as-cast gives
				// null and this call throws.
				aCPC.FindConnectionPoint(ref aGuid, out m_connectionPoint);
			}
		}
		public event DFileSystemImageImport_EventHandler UpdateImport
		{
			add
			{
				lock(this)
				{
					DFileSystemImageImport_SinkHelper aSinkHelper = 
						new DFileSystemImageImport_SinkHelper(value);

					int nCookie;
					m_connectionPoint.Advise(aSinkHelper, out nCookie);
					aSinkHelper.Cookie = nCookie;
					m_aEventSinkHelpers.Add(aSinkHelper.UpdateDelegate, aSinkHelper);
				}
			}

			remove
			{
				lock(this)
				{
					DFileSystemImageImport_SinkHelper aSinkHelper = 
						m_aEventSinkHelpers[value] as DFileSystemImageImport_SinkHelper;

					// A handler that was never added, or was already removed, finds no entry and
					// is ignored.
					if(aSinkHelper != null)
					{
						m_connectionPoint.Unadvise(aSinkHelper.Cookie);
						m_aEventSinkHelpers.Remove(aSinkHelper.UpdateDelegate);
					}
				}
			}
		}
		~DFileSystemImageImport_EventProvider()
		{
			Cleanup();
		}
		public void Dispose()
		{
			Cleanup();
			GC.SuppressFinalize(this);
		}
		private void Cleanup()
		{
			lock(this)
			{
				try
				{
					foreach(DFileSystemImageImport_SinkHelper aSinkHelper in m_aEventSinkHelpers.Values)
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
