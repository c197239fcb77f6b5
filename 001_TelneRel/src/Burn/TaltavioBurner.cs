/*
 * Wraps the IMAPI2 COM interfaces so a caller can list disc recorders, read the current media's
 * type and capacity, queue IMediaItem objects, and either burn them as an ISO9660/Joliet image or
 * erase the media. Init must run first: it creates both BackgroundWorkers and fills DiscRecorders
 * and the media list that the other members use. Burn and Format hand work to those workers. On
 * each worker thread, a COM Update event calls ReportProgress, which raises ProgressChanged and
 * then OnBurnProgress or OnFormatProgress. RunWorkerCompleted clears the busy flag and raises the
 * finished event with a result code. The burn thread and the progress handlers share _burnData and
 * _lastErrorMessage, and Dispose releases the workers and recorder COM objects.
 */
using System;
using System.ComponentModel;
using System.Runtime.InteropServices;
using System.Collections.Generic;
using System.IO;
using System.Threading;
using System.Text;
using TelneRel.Burn.IMAPI2.Interop;

namespace TelneRel.Burn
{
	public class TaltavioBurner : IDisposable
	{
		#region Members

		/// <summary>
		/// Passed as ClientName to the IMAPI data and erase format objects that both workers
		/// create.
		/// </summary>
		private const string ClientName = "TaltavioBurner";
		private BackgroundWorker backgroundBurnWorker = null;
		private BackgroundWorker backgroundFormatWorker = null;
		/// <summary>
		/// Capacity of the detected media in bytes; zero until DetectMedia succeeds, and
		/// UpdateCapacity does nothing while it stays zero.
		/// </summary>
		private long _totalDiscSize = 0;
		/// <summary>
		/// Bytes already used on the media plus the SizeOnDisc of every queued item, as recomputed
		/// by UpdateCapacity.
		/// </summary>
		private long _occupiedDiscSize = 0;
		/// <summary>
		/// Baseline taken from the media by DetectMedia, so UpdateCapacity can re-add the queued
		/// items to it without counting them twice.
		/// </summary>
		private long _mediaOccupiedDiscSize = 0;
		/// <summary>
		/// Set by Burn and cleared only in the burn completion handler; while it is true, a second
		/// Burn call cancels instead of starting.
		/// </summary>
		private bool _isBurning = false;
		private bool _isFormatting = false;
		private bool _quickFormat = false;
		private bool _closeMedia = false;
		private bool _ejectMedia = false;
		private bool _ejectMediaFormat = false;
		/// <summary>
		/// One instance serves as the burn worker's argument (uniqueRecorderId) and as the object
		/// passed to every burn ReportProgress call, so ProgressChanged reads whatever fields were
		/// last written on the worker thread.
		/// </summary>
		private BurnData _burnData = new BurnData();
		/// <summary>
		/// Null until InitializeMedia runs; the media methods return false while it is null.
		/// </summary>
		private List<IMediaItem> _mediaItems = null;
		/// <summary>
		/// Copied into IBurnVerification at the start of each burn, so a change takes effect on the
		/// next Burn call.
		/// </summary>
		private IMAPI_BURN_VERIFICATION_LEVEL _verificationLevel = IMAPI_BURN_VERIFICATION_LEVEL.IMAPI_BURN_VERIFICATION_NONE;
		/// <summary>
		/// Overwritten by each failing step and never cleared, so it can describe an earlier
		/// failure.
		/// </summary>
		private string _lastErrorMessage = string.Empty;
		#endregion

		#region Events

		/// <summary>
		/// iResultCode is 0 on success, -1 if the image could not be built or an unexpected
		/// exception ended the worker, and otherwise the COMException error code.
		/// </summary>
		public delegate void OnBurnFinishedHandler(int iResultCode);
		public event OnBurnFinishedHandler OnBurnFinished;
		/// <summary>
		/// iProgress is a 0–100 percentage only while data is being written; every other stage
		/// reports 0.
		/// </summary>
		public delegate void OnBurnProgressHandler(string sMessage, int iProgress);
		public event OnBurnProgressHandler OnBurnProgress;
		public delegate void OnFormatFinishedHandler(int iResultCode);
		public event OnFormatFinishedHandler OnFormatFinished;
		public delegate void OnFormatProgressHandler(string sMessage, int iProgress);
		public event OnFormatProgressHandler OnFormatProgress;

		#endregion

		#region Properties

		public long TotalDiscSize
		{
			get { return _totalDiscSize; }
			set { _totalDiscSize = value; }
		}

		public long OccupiedDiscSize
		{
			get { return _occupiedDiscSize; }
			set { _occupiedDiscSize = value; }
		}

		public bool IsBurning
		{
			get { return _isBurning; }
		}

		public bool IsFormatting
		{
			get { return _isFormatting; }
		}

		public bool QuickFormat
		{
			get { return _quickFormat; }
			set { _quickFormat = value; }
		}

		public bool CloseMedia
		{
			get { return _closeMedia; }
			set { _closeMedia = value; }
		}

		public bool EjectMedia
		{
			get { return _ejectMedia; }
			set { _ejectMedia = value; }
		}

		public bool EjectMediaFormat
		{
			get { return _ejectMediaFormat; }
			set { _ejectMediaFormat = value; }
		}

		public IMAPI_BURN_VERIFICATION_LEVEL VerificationLevel
		{
			get { return _verificationLevel; }
			set { _verificationLevel = value; }
		}

		public string LastErrorMessage
		{
			get { return _lastErrorMessage; }
		}

		/// <summary>
		/// Filled by InitializeMedia with one initialized recorder per ID; DeInitMediaRecorders
		/// releases their COM objects.
		/// </summary>
		public List<MsftDiscRecorder2> DiscRecorders
		{
			get;
			set;
		}

		/// <summary>
		/// Copied into the image's VolumeName when CreateMediaFileSystem builds a burn image.
		/// </summary>
		public string VolumeLabel
		{
			get;
			set;
		}

		#endregion

		#region Private Functions

		/// <summary>
		/// Replaces both lists with empty ones before probing. If the environment is unsupported,
		/// or a COMException occurs partway through, DiscRecorders keeps only the recorders added
		/// so far. The early return still passes through the finally block that releases
		/// discMaster.
		/// </summary>
		private void InitializeMedia()
		{
			_mediaItems = new List<IMediaItem>();
			DiscRecorders = new List<MsftDiscRecorder2>();
			MsftDiscMaster2 discMaster = null;

			try
			{
				// Attempt to create a new Disc Recorder object and, in the
				// process, check if the system has at least one Disc Recorder
				discMaster = new MsftDiscMaster2();

				// Check if there is at least one disc recorder supported/available
				if (!discMaster.IsSupportedEnvironment)
					return;

				// Enumerating the disc master yields the unique recorder ID strings that
				// InitializeDiscRecorder expects.
				foreach (string uniqueRecorderId in discMaster)
				{
					MsftDiscRecorder2 discRecorder = new MsftDiscRecorder2();
					discRecorder.InitializeDiscRecorder(uniqueRecorderId);

					DiscRecorders.Add(discRecorder);
				}
			}
			catch (COMException ex)
			{
				_lastErrorMessage = "Error:" + ex.ErrorCode.ToString() + " - Please install IMAPI2.";
				return;
			}
			finally
			{
				if (discMaster != null)
				{
					Marshal.ReleaseComObject(discMaster);
				}
			}
		}

		/// <summary>
		/// Idempotent: the handlers are wired only when the worker is created, so repeated Init
		/// calls do not subscribe twice.
		/// </summary>
		private void InitBackgroundWorker()
		{
			if (backgroundBurnWorker != null)
				return;

			backgroundBurnWorker = new BackgroundWorker();
			backgroundBurnWorker.WorkerReportsProgress = true;
			backgroundBurnWorker.WorkerSupportsCancellation = true;
			backgroundBurnWorker.DoWork += new DoWorkEventHandler(backgroundBurnWorker_DoWork);
			backgroundBurnWorker.RunWorkerCompleted += new RunWorkerCompletedEventHandler(backgroundBurnWorker_RunWorkerCompleted);
			backgroundBurnWorker.ProgressChanged += new ProgressChangedEventHandler(backgroundBurnWorker_ProgressChanged);
		}

		private void DeInitBackgroundWorker()
		{
			if (backgroundBurnWorker == null)
				return;

			// Removing a new delegate instance works because delegate equality compares the target
			// object and method, not the instance.
			backgroundBurnWorker.DoWork -= new DoWorkEventHandler(backgroundBurnWorker_DoWork);
			backgroundBurnWorker.RunWorkerCompleted -= new RunWorkerCompletedEventHandler(backgroundBurnWorker_RunWorkerCompleted);
			backgroundBurnWorker.ProgressChanged -= new ProgressChangedEventHandler(backgroundBurnWorker_ProgressChanged);

			try
			{
				// CancelAsync only sets CancellationPending and does not wait. The 100 ms pause
				// gives running work a chance to see the flag before Dispose. Exceptions are
				// swallowed so teardown always reaches the line that nulls the field.
				backgroundBurnWorker.CancelAsync();
				Thread.Sleep(100);
				backgroundBurnWorker.Dispose();
			}
			catch { }

			backgroundBurnWorker = null;
		}

		private void InitBackgroundWorkerFormat()
		{
			if (backgroundFormatWorker != null)
				return;

			backgroundFormatWorker = new BackgroundWorker();
			backgroundFormatWorker.WorkerReportsProgress = true;
			backgroundFormatWorker.WorkerSupportsCancellation = true;
			backgroundFormatWorker.DoWork += new DoWorkEventHandler(backgroundFormatWorker_DoWork);
			backgroundFormatWorker.RunWorkerCompleted += new RunWorkerCompletedEventHandler(backgroundFormatWorker_RunWorkerCompleted);
			backgroundFormatWorker.ProgressChanged += new ProgressChangedEventHandler(backgroundFormatWorker_ProgressChanged);
		}

		private void DeInitBackgroundWorkerFormat()
		{
			if (backgroundFormatWorker == null)
				return;

			backgroundFormatWorker.DoWork -= new DoWorkEventHandler(backgroundFormatWorker_DoWork);
			backgroundFormatWorker.RunWorkerCompleted -= new RunWorkerCompletedEventHandler(backgroundFormatWorker_RunWorkerCompleted);
			backgroundFormatWorker.ProgressChanged -= new ProgressChangedEventHandler(backgroundFormatWorker_ProgressChanged);

			try
			{
				backgroundFormatWorker.CancelAsync();
				Thread.Sleep(100);
				backgroundFormatWorker.Dispose();
			}
			catch { }

			backgroundFormatWorker = null;
		}

		/// <summary>
		/// Releases each recorder's COM object but leaves the list itself, and its now-released
		/// entries, in place.
		/// </summary>
		private void DeInitMediaRecorders()
		{
			if (DiscRecorders == null)
				return;

			foreach (MsftDiscRecorder2 recorder in DiscRecorders)
			{
				if (recorder != null)
				{
					Marshal.ReleaseComObject(recorder);
				}
			}
		}

		private void DeInit()
		{
			DeInitBackgroundWorker();
			DeInitBackgroundWorkerFormat();
			DeInitMediaRecorders();
		}

		/// <summary>
		/// The returned value is the bytes-per-sector multiplier that DetectMedia applies to
		/// IMAPI's sector counts.
		/// </summary>
		private int GetTypeValue(IMAPI_MEDIA_PHYSICAL_TYPE mediaType)
		{
			// The default of 2048 applies to every type not listed below, including the CD types.
			// The DVD, HD DVD and Blu-ray groups also get 2048.
			int nTypeValue = 2048;

			if (mediaType == IMAPI_MEDIA_PHYSICAL_TYPE.IMAPI_MEDIA_TYPE_DVDROM ||
				mediaType == IMAPI_MEDIA_PHYSICAL_TYPE.IMAPI_MEDIA_TYPE_DVDRAM ||
				mediaType == IMAPI_MEDIA_PHYSICAL_TYPE.IMAPI_MEDIA_TYPE_DVDPLUSR ||
				mediaType == IMAPI_MEDIA_PHYSICAL_TYPE.IMAPI_MEDIA_TYPE_DVDPLUSRW ||
				mediaType == IMAPI_MEDIA_PHYSICAL_TYPE.IMAPI_MEDIA_TYPE_DVDPLUSR_DUALLAYER ||
				mediaType == IMAPI_MEDIA_PHYSICAL_TYPE.IMAPI_MEDIA_TYPE_DVDDASHR ||
				mediaType == IMAPI_MEDIA_PHYSICAL_TYPE.IMAPI_MEDIA_TYPE_DVDDASHRW ||
				mediaType == IMAPI_MEDIA_PHYSICAL_TYPE.IMAPI_MEDIA_TYPE_DVDDASHR_DUALLAYER ||
				mediaType == IMAPI_MEDIA_PHYSICAL_TYPE.IMAPI_MEDIA_TYPE_DISK ||
				mediaType == IMAPI_MEDIA_PHYSICAL_TYPE.IMAPI_MEDIA_TYPE_HDDVDROM ||
				mediaType == IMAPI_MEDIA_PHYSICAL_TYPE.IMAPI_MEDIA_TYPE_HDDVDR ||
				mediaType == IMAPI_MEDIA_PHYSICAL_TYPE.IMAPI_MEDIA_TYPE_HDDVDRAM)
				nTypeValue = 2048;
			else if (mediaType == IMAPI_MEDIA_PHYSICAL_TYPE.IMAPI_MEDIA_TYPE_BDROM ||
					 mediaType == IMAPI_MEDIA_PHYSICAL_TYPE.IMAPI_MEDIA_TYPE_BDR ||
					 mediaType == IMAPI_MEDIA_PHYSICAL_TYPE.IMAPI_MEDIA_TYPE_BDRE ||
					 mediaType == IMAPI_MEDIA_PHYSICAL_TYPE.IMAPI_MEDIA_TYPE_BDRE)
				nTypeValue = 2048;

			return nTypeValue;
		}

		#region Burning

		/// <summary>
		/// Runs on a worker thread. It builds its own recorder from the ID in the BurnData
		/// argument, configures a data format object from the current settings, builds the image,
		/// and writes it. e.Result becomes 0, -1, or a COM error code for the completion handler.
		/// </summary>
		private void backgroundBurnWorker_DoWork(object sender, DoWorkEventArgs e)
		{
			MsftDiscRecorder2 discRecorder = null;
			MsftDiscFormat2Data discFormatData = null;

			try
			{
				discRecorder = new MsftDiscRecorder2();
				BurnData burnData = (BurnData)e.Argument;
				discRecorder.InitializeDiscRecorder(burnData.uniqueRecorderId);

				discFormatData = new MsftDiscFormat2Data();
				discFormatData.Recorder = discRecorder;
				discFormatData.ClientName = ClientName;
				discFormatData.ForceMediaToBeClosed = _closeMedia;

				// The cast queries the data format object for its IBurnVerification interface so
				// the verification level can be set.
				IBurnVerification burnVerification = (IBurnVerification)discFormatData;
				burnVerification.BurnVerificationLevel = _verificationLevel;

				object[] multisessionInterfaces = null;

				// For media that already holds data, the multisession interfaces let the new image
				// import the existing sessions; for blank media they stay null and a fresh image
				// is built.
				if (!discFormatData.MediaHeuristicallyBlank)
				{
					multisessionInterfaces = discFormatData.MultisessionInterfaces;
				}

				System.Runtime.InteropServices.ComTypes.IStream fileSystem;

				// Image building can fail or be cancelled; either way, nothing is written and the
				// completion handler receives -1.
				if (!CreateMediaFileSystem(discRecorder, multisessionInterfaces, out fileSystem))
				{
					e.Result = -1;
					return;
				}

				// Subscribed only around Write, so write progress is reported only while Write
				// runs.
				discFormatData.Update += new DiscFormat2Data_EventHandler(discFormatData_Update);

				try
				{
					// Write blocks this thread until it finishes; progress arrives through
					// discFormatData_Update during the call.
					discFormatData.Write(fileSystem);
					e.Result = 0;
				}
				catch (COMException ex)
				{
					e.Result = ex.ErrorCode;
					_lastErrorMessage = "Error: " + ex.ErrorCode.ToString() + " - IDiscFormat2Data.Write failed: " + ex.Message;
				}
				finally
				{
					if (fileSystem != null)
					{
						// FinalReleaseComObject drops every runtime-callable-wrapper reference to
						// the image stream, whether Write succeeded or not.
						Marshal.FinalReleaseComObject(fileSystem);
					}
				}

				discFormatData.Update -= new DiscFormat2Data_EventHandler(discFormatData_Update);

				// Reached even when Write failed, because the inner catch absorbs that
				// COMException; only an exception outside it skips the eject.
				if (_ejectMedia)
				{
					discRecorder.EjectMedia();
				}
			}
			catch (COMException ex)
			{
				_lastErrorMessage = "Error: " + ex.ErrorCode.ToString() + " - IDiscFormat2Data.Write exception: " + ex.Message;
				e.Result = ex.ErrorCode;
			}
			finally
			{
				if (discRecorder != null)
				{
					Marshal.ReleaseComObject(discRecorder);
				}

				if (discFormatData != null)
				{
					Marshal.ReleaseComObject(discFormatData);
				}
			}
		}

		/// <summary>
		/// Raised by IMAPI on the burn thread during Write. A Burn call that requests cancellation
		/// only takes effect here, at the next progress callback, through CancelWrite.
		/// </summary>
		void discFormatData_Update([In, MarshalAs(UnmanagedType.IDispatch)] object sender,
								   [In, MarshalAs(UnmanagedType.IDispatch)] object progress)
		{
			if (backgroundBurnWorker.CancellationPending)
			{
				IDiscFormat2Data format = (IDiscFormat2Data)sender;
				format.CancelWrite();
			}
			else
			{
				// Copies the event fields into the shared _burnData and reports percent 0; the
				// real percentage is derived later in backgroundBurnWorker_ProgressChanged.
				IDiscFormat2DataEventArgs eventArgs = (IDiscFormat2DataEventArgs)progress;
				_burnData.task = BURN_MEDIA_TASK.BURN_MEDIA_TASK_WRITING;
				_burnData.elapsedTime = eventArgs.ElapsedTime;
				_burnData.remainingTime = eventArgs.RemainingTime;
				_burnData.totalTime = eventArgs.TotalTime;
				_burnData.currentAction = eventArgs.CurrentAction;
				_burnData.startLba = eventArgs.StartLba;
				_burnData.sectorCount = eventArgs.SectorCount;
				_burnData.lastReadLba = eventArgs.LastReadLba;
				_burnData.lastWrittenLba = eventArgs.LastWrittenLba;
				_burnData.totalSystemBuffer = eventArgs.TotalSystemBuffer;
				_burnData.usedSystemBuffer = eventArgs.UsedSystemBuffer;
				_burnData.freeSystemBuffer = eventArgs.FreeSystemBuffer;
				backgroundBurnWorker.ReportProgress(0, _burnData);
			}
		}

		private void backgroundBurnWorker_RunWorkerCompleted(object sender, RunWorkerCompletedEventArgs e)
		{
			// e.Error is set when DoWork ended with an exception it did not catch (anything other
			// than a COMException), and reading e.Result in that case would throw, so -1 is used
			// instead.
			int nResult = e.Error != null ? -1 : (int)e.Result;
			_isBurning = false;
			if (OnBurnFinished != null)
				OnBurnFinished(nResult);
		}

		void RaiseProgress(string sMessage, int iProgress)
		{
			if (OnBurnProgress != null)
				OnBurnProgress(sMessage, iProgress);
		}

		/// <summary>
		/// Runs in the context where the worker was started and turns the raw BurnData into a
		/// message and percentage for OnBurnProgress.
		/// </summary>
		private void backgroundBurnWorker_ProgressChanged(object sender, ProgressChangedEventArgs e)
		{
			BurnData progressData = (BurnData)e.UserState;

			if (progressData.task == BURN_MEDIA_TASK.BURN_MEDIA_TASK_FILE_SYSTEM)
			{
				RaiseProgress(progressData.statusMessage, 0);
			}
			else if (progressData.task == BURN_MEDIA_TASK.BURN_MEDIA_TASK_WRITING)
			{
				switch (progressData.currentAction)
				{
					case IMAPI_FORMAT2_DATA_WRITE_ACTION.IMAPI_FORMAT2_DATA_WRITE_ACTION_VALIDATING_MEDIA:
						RaiseProgress("Validating current media...", 0);
						break;
					case IMAPI_FORMAT2_DATA_WRITE_ACTION.IMAPI_FORMAT2_DATA_WRITE_ACTION_FORMATTING_MEDIA:
						RaiseProgress("Formatting media...", 0);
						break;
					case IMAPI_FORMAT2_DATA_WRITE_ACTION.IMAPI_FORMAT2_DATA_WRITE_ACTION_INITIALIZING_HARDWARE:
						RaiseProgress("Initializing hardware...", 0);
						break;
					case IMAPI_FORMAT2_DATA_WRITE_ACTION.IMAPI_FORMAT2_DATA_WRITE_ACTION_CALIBRATING_POWER:
						RaiseProgress("Optimizing laser intensity...", 0);
						break;
					case IMAPI_FORMAT2_DATA_WRITE_ACTION.IMAPI_FORMAT2_DATA_WRITE_ACTION_WRITING_DATA:

						// The multiplication by 100 happens in long before the division. Example:
						// startLba 1000, lastWrittenLba 6000, sectorCount 10000 gives 5000 sectors
						// written and 5000*100/10000 = 50%.
						long lSectorsWritten = progressData.lastWrittenLba - progressData.startLba;
						if (lSectorsWritten > 0 && progressData.sectorCount > 0)
						{
							int i = (int)(100 * lSectorsWritten / progressData.sectorCount);
							RaiseProgress(string.Format("Progress: {0}%", i), i);
						}
						else
						{
							// Covers the start of writing, when nothing past startLba is written
							// yet, and a zero sectorCount that would otherwise divide by zero.
							RaiseProgress("Progress 0%", 0);
						}
						break;
					case IMAPI_FORMAT2_DATA_WRITE_ACTION.IMAPI_FORMAT2_DATA_WRITE_ACTION_FINALIZATION:
						RaiseProgress("Finalizing writing...", 0);
						break;
					case IMAPI_FORMAT2_DATA_WRITE_ACTION.IMAPI_FORMAT2_DATA_WRITE_ACTION_COMPLETED:
						RaiseProgress("Completed!", 0);
						break;
					case IMAPI_FORMAT2_DATA_WRITE_ACTION.IMAPI_FORMAT2_DATA_WRITE_ACTION_VERIFYING:
						RaiseProgress("Verifying", 0);
						break;
				}
			}
		}

		#endregion

		#region Formatting

		/// <summary>
		/// Runs on the format worker thread, with the recorder's unique ID string as its argument.
		/// FullErase is the inverse of QuickFormat. e.Result is 0 or a COM error code.
		/// </summary>
		private void backgroundFormatWorker_DoWork(object sender, DoWorkEventArgs e)
		{
			MsftDiscRecorder2 discRecorder = null;
			MsftDiscFormat2Erase discFormatErase = null;

			try
			{
				discRecorder = new MsftDiscRecorder2();
				string sUniqueRecorderId = (string)e.Argument;
				discRecorder.InitializeDiscRecorder(sUniqueRecorderId);

				discFormatErase = new MsftDiscFormat2Erase();
				discFormatErase.Recorder = discRecorder;
				discFormatErase.ClientName = ClientName;
				discFormatErase.FullErase = !_quickFormat;

				discFormatErase.Update += new DiscFormat2Erase_EventHandler(discFormatErase_Update);

				try
				{
					discFormatErase.EraseMedia();
					e.Result = 0;
				}
				catch (COMException ex)
				{
					e.Result = ex.ErrorCode;
					_lastErrorMessage = "Error: " + ex.ErrorCode.ToString() + " - IDiscFormat2.EraseMedia failed: " + ex.Message;
				}

				// As in the burn path, an EraseMedia failure is caught above, so the eject still
				// runs when EjectMediaFormat is set.
				discFormatErase.Update -= new DiscFormat2Erase_EventHandler(discFormatErase_Update);

				if (_ejectMediaFormat)
				{
					discRecorder.EjectMedia();
				}
			}
			catch (COMException ex)
			{
				// Unlike the other handlers, this stores only the raw exception message, without
				// an error-code prefix.
				_lastErrorMessage = ex.Message;
				e.Result = ex.ErrorCode;
			}
			finally
			{
				if (discRecorder != null)
				{
					Marshal.ReleaseComObject(discRecorder);
				}

				if (discFormatErase != null)
				{
					Marshal.ReleaseComObject(discFormatErase);
				}
			}
		}

		void discFormatErase_Update([In, MarshalAs(UnmanagedType.IDispatch)] object sender,
									int elapsedSeconds,
									int estimatedTotalSeconds)
		{
			// The result is truncated integer percent, for example 30 s elapsed of 120 s estimated
			// gives 25. A zero or negative estimate reports 0 instead of dividing by zero.
			int nPercent = estimatedTotalSeconds > 0 ? elapsedSeconds * 100 / estimatedTotalSeconds : 0;
			backgroundFormatWorker.ReportProgress(nPercent);
		}

		void RaiseProgressFormat(string sMessage, int iProgress)
		{
			if (OnFormatProgress != null)
				OnFormatProgress(sMessage, iProgress);
		}

		private void backgroundFormatWorker_ProgressChanged(object sender, ProgressChangedEventArgs e)
		{
			RaiseProgressFormat(string.Format("Formatting {0}%...", e.ProgressPercentage), e.ProgressPercentage);
		}

		/// <summary>
		/// Reads e.Result directly, so the value is whatever the format DoWork stored: 0 or the COM
		/// error code.
		/// </summary>
		private void backgroundFormatWorker_RunWorkerCompleted(object sender, RunWorkerCompletedEventArgs e)
		{
			int nResult = (int)e.Result;
			_isFormatting = false;

			if (OnFormatFinished != null)
				OnFormatFinished(nResult);
		}

		#endregion

		/// <summary>
		/// Unknown and any unlisted type fall through to "Unknown Media Type"; this text is what
		/// DetectMedia returns to the caller.
		/// </summary>
		private static string GetMediaTypeString(IMAPI_MEDIA_PHYSICAL_TYPE mediaType)
		{
			switch (mediaType)
			{
				case IMAPI_MEDIA_PHYSICAL_TYPE.IMAPI_MEDIA_TYPE_UNKNOWN:
					break;
				case IMAPI_MEDIA_PHYSICAL_TYPE.IMAPI_MEDIA_TYPE_CDROM:
					return "CD-ROM";
				case IMAPI_MEDIA_PHYSICAL_TYPE.IMAPI_MEDIA_TYPE_CDR:
					return "CD-R";
				case IMAPI_MEDIA_PHYSICAL_TYPE.IMAPI_MEDIA_TYPE_CDRW:
					return "CD-RW";
				case IMAPI_MEDIA_PHYSICAL_TYPE.IMAPI_MEDIA_TYPE_DVDROM:
					return "DVD ROM";
				case IMAPI_MEDIA_PHYSICAL_TYPE.IMAPI_MEDIA_TYPE_DVDRAM:
					return "DVD-RAM";
				case IMAPI_MEDIA_PHYSICAL_TYPE.IMAPI_MEDIA_TYPE_DVDPLUSR:
					return "DVD+R";
				case IMAPI_MEDIA_PHYSICAL_TYPE.IMAPI_MEDIA_TYPE_DVDPLUSRW:
					return "DVD+RW";
				case IMAPI_MEDIA_PHYSICAL_TYPE.IMAPI_MEDIA_TYPE_DVDPLUSR_DUALLAYER:
					return "DVD+R Dual Layer";
				case IMAPI_MEDIA_PHYSICAL_TYPE.IMAPI_MEDIA_TYPE_DVDDASHR:
					return "DVD-R";
				case IMAPI_MEDIA_PHYSICAL_TYPE.IMAPI_MEDIA_TYPE_DVDDASHRW:
					return "DVD-RW";
				case IMAPI_MEDIA_PHYSICAL_TYPE.IMAPI_MEDIA_TYPE_DVDDASHR_DUALLAYER:
					return "DVD-R Dual Layer";
				case IMAPI_MEDIA_PHYSICAL_TYPE.IMAPI_MEDIA_TYPE_DISK:
					return "random-access writes";
				case IMAPI_MEDIA_PHYSICAL_TYPE.IMAPI_MEDIA_TYPE_DVDPLUSRW_DUALLAYER:
					return "DVD+RW DL";
				case IMAPI_MEDIA_PHYSICAL_TYPE.IMAPI_MEDIA_TYPE_HDDVDROM:
					return "HD DVD-ROM";
				case IMAPI_MEDIA_PHYSICAL_TYPE.IMAPI_MEDIA_TYPE_HDDVDR:
					return "HD DVD-R";
				case IMAPI_MEDIA_PHYSICAL_TYPE.IMAPI_MEDIA_TYPE_HDDVDRAM:
					return "HD DVD-RAM";
				case IMAPI_MEDIA_PHYSICAL_TYPE.IMAPI_MEDIA_TYPE_BDROM:
					return "Blu-ray DVD (BD-ROM)";
				case IMAPI_MEDIA_PHYSICAL_TYPE.IMAPI_MEDIA_TYPE_BDR:
					return "Blu-ray media";
				case IMAPI_MEDIA_PHYSICAL_TYPE.IMAPI_MEDIA_TYPE_BDRE:
					return "Blu-ray Rewritable media";
			}
			return "Unknown Media Type";
		}

		/// <summary>
		/// Unlisted profiles return an empty string, which GetSupportedMediaFormat uses as the
		/// signal to skip that profile.
		/// </summary>
		private static string GetProfileTypeString(IMAPI_PROFILE_TYPE profileType)
		{
			switch (profileType)
			{
				case IMAPI_PROFILE_TYPE.IMAPI_PROFILE_TYPE_CD_RECORDABLE:
					return "CD-R";
				case IMAPI_PROFILE_TYPE.IMAPI_PROFILE_TYPE_CD_REWRITABLE:
					return "CD-RW";
				case IMAPI_PROFILE_TYPE.IMAPI_PROFILE_TYPE_DVDROM:
					return "DVD ROM";
				case IMAPI_PROFILE_TYPE.IMAPI_PROFILE_TYPE_DVD_DASH_RECORDABLE:
					return "DVD-R";
				case IMAPI_PROFILE_TYPE.IMAPI_PROFILE_TYPE_DVD_RAM:
					return "DVD-RAM";
				case IMAPI_PROFILE_TYPE.IMAPI_PROFILE_TYPE_DVD_PLUS_R:
					return "DVD+R";
				case IMAPI_PROFILE_TYPE.IMAPI_PROFILE_TYPE_DVD_PLUS_RW:
					return "DVD+RW";
				case IMAPI_PROFILE_TYPE.IMAPI_PROFILE_TYPE_DVD_PLUS_R_DUAL:
					return "DVD+R Dual Layer";
				case IMAPI_PROFILE_TYPE.IMAPI_PROFILE_TYPE_DVD_DASH_REWRITABLE:
					return "DVD-RW";
				case IMAPI_PROFILE_TYPE.IMAPI_PROFILE_TYPE_DVD_DASH_RW_SEQUENTIAL:
					return "DVD-RW Sequential";
				case IMAPI_PROFILE_TYPE.IMAPI_PROFILE_TYPE_DVD_DASH_R_DUAL_SEQUENTIAL:
					return "DVD-R DL Sequential";
				case IMAPI_PROFILE_TYPE.IMAPI_PROFILE_TYPE_DVD_DASH_R_DUAL_LAYER_JUMP:
					return "DVD-R Dual Layer";
				case IMAPI_PROFILE_TYPE.IMAPI_PROFILE_TYPE_DVD_PLUS_RW_DUAL:
					return "DVD+RW DL";
				case IMAPI_PROFILE_TYPE.IMAPI_PROFILE_TYPE_BD_ROM:
					return "Blu-ray DVD (BD-ROM)";
				case IMAPI_PROFILE_TYPE.IMAPI_PROFILE_TYPE_BD_R_SEQUENTIAL:
					return "Blu-ray media Sequential";
				case IMAPI_PROFILE_TYPE.IMAPI_PROFILE_TYPE_BD_R_RANDOM_RECORDING:
					return "Blu-ray media";
				case IMAPI_PROFILE_TYPE.IMAPI_PROFILE_TYPE_BD_REWRITABLE:
					return "Blu-ray Rewritable media";
				case IMAPI_PROFILE_TYPE.IMAPI_PROFILE_TYPE_HD_DVD_ROM:
					return "HD DVD-ROM";
				case IMAPI_PROFILE_TYPE.IMAPI_PROFILE_TYPE_HD_DVD_RECORDABLE:
					return "HD DVD-R";
				case IMAPI_PROFILE_TYPE.IMAPI_PROFILE_TYPE_HD_DVD_RAM:
					return "HD DVD-RAM";
			}
			return string.Empty;
		}

		#endregion

		#region Public Functions

		/// <summary>
		/// Must run before Burn, Format or AddMedia, which rely on the workers and the media list.
		/// A second call keeps the existing workers but replaces DiscRecorders and the queued media
		/// with new empty lists.
		/// </summary>
		public void Init()
		{
			InitBackgroundWorker();
			InitBackgroundWorkerFormat();
			InitializeMedia();
		}

		/// <summary>
		/// Returns the recorder's supported profiles as a comma-separated list of names, such as
		/// "CD-R, DVD-R". It returns "Recorder not supported" for a null or unsupported recorder
		/// and an error text on COMException. The temporary format object is always released.
		/// </summary>
		public string GetSupportedMediaFormat(IDiscRecorder2 discRecorder)
		{
			string sMediaFormat = "Recorder not supported";

			if (discRecorder == null)
				return sMediaFormat;

			IDiscFormat2Data discFormatData = null;
			try
			{
				discFormatData = new MsftDiscFormat2Data();

				if (!discFormatData.IsRecorderSupported(discRecorder))
					return sMediaFormat;

				StringBuilder sb = new StringBuilder();
				foreach (IMAPI_PROFILE_TYPE profileType in discRecorder.SupportedProfiles)
				{
					string profileTypeString = GetProfileTypeString(profileType);

					if (string.IsNullOrEmpty(profileTypeString))
					{
						continue;
					}

					if (sb.Length > 0)
						sb.Append(", ");

					sb.Append(profileTypeString);
				}

				sMediaFormat = sb.ToString();
			}
			catch (COMException ex)
			{
				_lastErrorMessage = "Error:" + ex.ErrorCode.ToString() + " - Error getting supported types.";
				sMediaFormat = "Error getting supported types.";
			}
			finally
			{
				if (discFormatData != null)
				{
					Marshal.ReleaseComObject(discFormatData);
				}
			}

			return sMediaFormat;
		}

		/// <summary>
		/// Detect MEDIA GetTypeString
		/// </summary>
		public string DetectMedia(IDiscRecorder2 discRecorder)
		{
			// Returns the physical media name and updates the three size fields from IMAPI's
			// sector counts. UpdateCapacity and the capacity strings depend on these sizes, so
			// DetectMedia should run before them.
			string sDetectedMedia = "Media not supported!";
			if (discRecorder == null)
				return sDetectedMedia;

			MsftFileSystemImage fileSystemImage = null;
			MsftDiscFormat2Data discFormatData = null;
			try
			{
				discFormatData = new MsftDiscFormat2Data();

				// Zeroes total and occupied size but leaves _mediaOccupiedDiscSize at its previous
				// value; with a zero total, UpdateCapacity does nothing.
				if (!discFormatData.IsCurrentMediaSupported(discRecorder))
				{
					_totalDiscSize = 0;
					_occupiedDiscSize = 0;

					return sDetectedMedia;
				}

				discFormatData.Recorder = discRecorder;
				IMAPI_MEDIA_PHYSICAL_TYPE mediaType = discFormatData.CurrentPhysicalMediaType;

				sDetectedMedia = GetMediaTypeString(mediaType);
				int nTypeValue = GetTypeValue(mediaType);

				fileSystemImage = new MsftFileSystemImage();
				fileSystemImage.ChooseImageDefaultsForMediaType(mediaType);

				if (!discFormatData.MediaHeuristicallyBlank)
				{
					fileSystemImage.MultisessionInterfaces = discFormatData.MultisessionInterfaces;
					fileSystemImage.ImportFileSystem();
				}

				// Each count is cast to long before the multiply, so large media cannot overflow
				// int. Example: 2,295,104 total sectors * 2048 gives 4,700,372,992 bytes; with
				// 2,000,000 free sectors, occupied is 295,104 * 2048 = 604,372,992 bytes.
				long nTotalDiscSize = (long)nTypeValue * discFormatData.TotalSectorsOnMedia;
				long occupiedDiscSize = (long)nTypeValue * (discFormatData.TotalSectorsOnMedia - discFormatData.FreeSectorsOnMedia);

				_totalDiscSize = nTotalDiscSize;
				_occupiedDiscSize = occupiedDiscSize;
				_mediaOccupiedDiscSize = occupiedDiscSize;
			}
			catch (COMException ex)
			{
				// Sizes keep their previous values, and the returned text may already be the media
				// name if the failure came after GetMediaTypeString.
				_lastErrorMessage = "Error:" + ex.ErrorCode.ToString() + " - Error getting supported types: " + ex.Message;
			}
			finally
			{
				if (discFormatData != null)
				{
					Marshal.ReleaseComObject(discFormatData);
				}
				if (fileSystemImage != null)
				{
					Marshal.ReleaseComObject(fileSystemImage);
				}
			}

			return sDetectedMedia;
		}

		/// <summary>
		/// Uses MB below 1024^3 bytes and GB otherwise. Example: 734,003,200 bytes / 1,048,576
		/// gives "700.00MB"; 4,700,372,992 bytes / 1,073,741,824 gives "4.38GB". The decimal
		/// separator follows the current culture.
		/// </summary>
		public string GetDiscCapacity()
		{
			string sDiscCapacity = string.Format("{0:F2}MB", 0);
			if (_totalDiscSize == 0)
				return sDiscCapacity;

			sDiscCapacity = _totalDiscSize < Math.Pow(1024, 3) ?
				string.Format("{0:F2}MB", _totalDiscSize / Math.Pow(1024, 2)) :
				string.Format("{0:F2}GB", _totalDiscSize / Math.Pow(1024, 3));

			return sDiscCapacity;
		}

		/// <summary>
		/// Same MB/GB rule as GetDiscCapacity, applied to the occupied size, which includes queued
		/// items after UpdateCapacity runs.
		/// </summary>
		public string GetDiscOccupiedSize()
		{
			string sDiscCapacity = string.Format("{0:F2}MB", 0);
			if (_occupiedDiscSize == 0)
				return sDiscCapacity;

			sDiscCapacity = _occupiedDiscSize < Math.Pow(1024, 3) ?
				string.Format("{0:F2}MB", _occupiedDiscSize / Math.Pow(1024, 2)) :
				string.Format("{0:F2}GB", _occupiedDiscSize / Math.Pow(1024, 3));

			return sDiscCapacity;
		}

		/// <summary>
		/// Acts as a toggle. While a burn runs, it requests cancellation and returns false.
		/// Otherwise it stores the recorder's unique ID in _burnData, starts the worker and returns
		/// true. Returns false for a null recorder.
		/// </summary>
		public bool Burn(IDiscRecorder2 discRecorder)
		{
			bool bIsBurning = false;
			if (discRecorder == null)
				return bIsBurning;

			if (_isBurning)
			{
				// Cancella processo di scrittura
				backgroundBurnWorker.CancelAsync();
			}
			else
			{
				_isBurning = true;
				// Avvia processo di scrittura
				_burnData.uniqueRecorderId = discRecorder.ActiveDiscRecorder;
				backgroundBurnWorker.RunWorkerAsync(_burnData);
				bIsBurning = true;
			}

			return bIsBurning;
		}

		/// <summary>
		/// Starts an erase on the given recorder's ID. BackgroundWorker.RunWorkerAsync throws
		/// InvalidOperationException if the format worker is still busy.
		/// </summary>
		public bool Format(IDiscRecorder2 discRecorder)
		{
			bool bIsFormatting = false;
			if (discRecorder == null)
				return bIsFormatting;

			_isFormatting = true;
			// Avvia processo di formattazione
			backgroundFormatWorker.RunWorkerAsync(discRecorder.ActiveDiscRecorder);
			bIsFormatting = true;

			return bIsFormatting;
		}

		#endregion

		#region Media Source

		/// <summary>
		/// Recomputes from the media baseline each time rather than adjusting incrementally.
		/// Example: a baseline of 100 MB with items of 50 MB and 20 MB gives 170 MB. The result is
		/// not checked against _totalDiscSize.
		/// </summary>
		public void UpdateCapacity()
		{
			if (_totalDiscSize == 0)
				return;

			_occupiedDiscSize = _mediaOccupiedDiscSize;
			foreach (IMediaItem item in _mediaItems)
			{
				_occupiedDiscSize += item.SizeOnDisc;
			}
		}

		/// <summary>
		/// Tears down both workers and releases the recorders through DeInit.
		/// </summary>
		public void Dispose()
		{
			DeInit();
		}

		/// <summary>
		/// Aggiunge il media specificato alla lista dei media elaborati
		/// </summary>
		/// <param name="item">Media da elaborare</param>
		/// <returns>Esito dell'operazione</returns>
		public bool AddMedia(IMediaItem item)
		{
			// Returns false only before Init. The same item can be added twice, and it is then
			// counted twice in the occupied size and added twice to the image.
			bool bRetVal = false;
			if (_mediaItems == null)
				return bRetVal;

			_mediaItems.Add(item);
			bRetVal = true;

			UpdateCapacity();

			return bRetVal;
		}

		public bool RemoveMedia(IMediaItem item)
		{
			bool bRetVal = false;
			if (_mediaItems == null)
				return bRetVal;

			// Returns true even when the item was not in the list, because List.Remove's result is
			// ignored.
			_mediaItems.Remove(item);
			bRetVal = true;

			UpdateCapacity();

			return bRetVal;
		}

		public bool ClearMedia()
		{
			bool bRetVal = false;
			if (_mediaItems == null)
				return bRetVal;

			// After clearing, the occupied size falls back to the media baseline, provided a
			// nonzero capacity has been detected.
			_mediaItems.Clear();
			bRetVal = true;

			UpdateCapacity();

			return bRetVal;
		}

		#endregion

		#region File System

		/// <summary>
		/// Called on the burn worker thread. On success, dataStream holds the image stream, and the
		/// caller must release it. On a COMException or cancellation, dataStream is null and the
		/// method returns false.
		/// </summary>
		private bool CreateMediaFileSystem(IDiscRecorder2 discRecorder, object[] multisessionInterfaces, out System.Runtime.InteropServices.ComTypes.IStream dataStream)
		{
			MsftFileSystemImage fileSystemImage = null;

			try
			{
				fileSystemImage = new MsftFileSystemImage();
				// Takes defaults from the recorder's current media first, then narrows the file
				// systems to ISO9660 plus Joliet.
				fileSystemImage.ChooseImageDefaults(discRecorder);
				fileSystemImage.FileSystemsToCreate = FsiFileSystems.FsiFileSystemISO9660 | FsiFileSystems.FsiFileSystemJoliet;
				fileSystemImage.VolumeName = VolumeLabel;
				

				fileSystemImage.Update += new DFileSystemImage_EventHandler(fileSystemImage_Update);

				// Importing the previous sessions keeps files already on the media in the new
				// image's directory tree.
				if (multisessionInterfaces != null)
				{
					fileSystemImage.MultisessionInterfaces = multisessionInterfaces;
					fileSystemImage.ImportFileSystem();
				}

				IFsiDirectoryItem rootFolder = fileSystemImage.Root;

				foreach (IMediaItem item in _mediaItems)
				{
					// Cancellation is checked between items, so an item being added is finished
					// first; a cancelled, partly filled image is discarded below.
					if (backgroundBurnWorker.CancellationPending)
					{
						break;
					}
					item.AddToFileSystem(rootFolder);
				}

				fileSystemImage.Update -= new DFileSystemImage_EventHandler(fileSystemImage_Update);

				if (backgroundBurnWorker.CancellationPending)
				{
					dataStream = null;
					return false;
				}

				// CreateResultImage builds the image whose stream is handed to Write;
				// fileSystemImage is released in finally.
				IFileSystemImageResult fsiResult = fileSystemImage.CreateResultImage();
				dataStream = fsiResult.ImageStream;
			}
			catch (COMException ex)
			{
				_lastErrorMessage = "Error: " + ex.ErrorCode.ToString() + " - Create File System Error: " + ex.Message;
				dataStream = null;
				return false;
			}
			finally
			{
				if (fileSystemImage != null)
				{
					Marshal.ReleaseComObject(fileSystemImage);
				}
			}

			return true;
		}

		/// <summary>
		/// Raised while items are added to the image. A callback with an empty file name reports
		/// nothing. The percentage is passed to ReportProgress, but the burn ProgressChanged
		/// handler shows only the message, with 0, for this task.
		/// </summary>
		void fileSystemImage_Update([In, MarshalAs(UnmanagedType.IDispatch)] object sender,
									[In, MarshalAs(UnmanagedType.BStr)] string currentFile,
									[In] int copiedSectors,
									[In] int totalSectors)
		{
			int nPercent = 0;

			if (copiedSectors > 0 && totalSectors > 0)
			{
				nPercent = copiedSectors * 100 / totalSectors;
			}

			if (!string.IsNullOrEmpty(currentFile))
			{
				// FileInfo is used only to strip the directory, so the status message shows just
				// the file name.
				FileInfo fi = new FileInfo(currentFile);
				_burnData.statusMessage = "Adding \"" + fi.Name + "\" to image...";
				_burnData.task = BURN_MEDIA_TASK.BURN_MEDIA_TASK_FILE_SYSTEM;
				backgroundBurnWorker.ReportProgress(nPercent, _burnData);
			}
		}

		#endregion
	}
}
