using System;
using System.Collections.Generic;
using System.Linq;
using System.Windows.Forms; 
using System.IO;
using System.Drawing;

using LineSharp;
using LineSharp.Common;

using TelneRel.Functions.SystemInfo;

namespace LineWrapper
{
	/// <summary>
	/// This class is used to manage Line authentication and obtain line messages.
	/// </summary>
	public class Wrapper : IDisposable
	{
		#region Variables
		private LineClient client = null;

		private string _email = string.Empty;
		private string _password = string.Empty;
		private string _accessToken;

		public delegate void LineErrorMessage(string sMessage);

		public event EventHandler Connected;
		public event LineErrorMessage OnErrorMessage;

		private Dictionary<LineSharp.Common.ContentType, Type> medias;

		private PinMessage frmMessage = null;

		private bool _isInitialized = false;
		#endregion

		#region Constructor
		public Wrapper()
		{ 
			LoadMediaTypes();
		} 
		#endregion

		#region Public
		/// <summary>
		/// Initializes the communication manager.
		/// </summary>
		/// <param name="sEmail"></param>
		/// <param name="sPassword"></param>
		/// <param name="sAccessToken"></param>
		/// <returns></returns>
		public bool Initialize(string sEmail, string sPassword, string sAccessToken)
		{
			// Cleared before the new client is created, so both message getters return nothing
			// until Line_OnLogin reports SUCCESS.
			_isInitialized = false;
			
			_accessToken = sAccessToken;
			_email = sEmail;
			_password = sPassword;

			client = new LineClient();
			client.OnLogin += new LineClient.LoggedInEvent(Line_OnLogin);

			return Login(sEmail, sPassword);
		}
		/// <summary>
		/// Log in to Line service if already initialized.
		/// </summary>
		/// <param name="sEmail"></param>
		/// <param name="password"></param>
		/// <returns></returns>
		public bool Login(string sEmail, string password)
		{
			bool bRet = false;
			if (client == null) return bRet;
			// A stored access token is used for a token login instead of the password; OnLogin
			// reports the result.
			if (!string.IsNullOrEmpty(_accessToken))
			{
				client.TokenLogin(_accessToken);
				return !bRet;
			}

			bRet = client.Login(sEmail,password);

			//right now when this returns true it hasn't yet logged in.
			return bRet;
		}
		/// <summary>
		/// Disconnect from line.
		/// </summary>
		/// <param name="sEmail"></param>
		/// <param name="username"></param>
		/// <param name="password"></param>
		/// <returns></returns>
		public bool Logoff(string sEmail, string username, string password)
		{
			bool bRet = false;
			if (client == null) return bRet;
			if (string.IsNullOrEmpty(_accessToken)) return bRet;

			try
			{
				this.client.Logout();
				bRet = true;
			}
			catch
			{
				bRet = false;
			}

			// The token is cleared even when Logout throws.
			_accessToken = string.Empty;

			return bRet;
		}
		/// <summary>
		/// Disconnect from line
		/// </summary>
		/// <returns></returns>
		public bool Logoff()
		{
			return Logoff(string.Empty, string.Empty, string.Empty);
		}
		/// <summary>
		/// Gets the bool indicator whether the component is initialized or not.
		/// </summary>
		public bool IsInitialized
		{
			get { return _isInitialized; }
		}
		/// <summary>
		/// Gets the access token
		/// </summary>
		public string AccessToken
		{
			get { return _accessToken; }
		}
		/// <summary>
		/// GC
		/// </summary>
		public void Dispose()
		{
			// Runs before the client is unsubscribed and disposed because it uses the client.
			Logoff();
			_accessToken = string.Empty;

			if (client != null)
			{
				client.OnLogin -= new LineClient.LoggedInEvent(Line_OnLogin);
				client.Dispose();
			}
			client = null; 
		}

		public delegate void MessageCallback(List<Message> mess, Exception ex);
		#region MessageAsync
		/// <summary>
		/// Get messages asynchronously.
		/// </summary>
		/// <param name="iLimit"></param>
		/// <param name="callback"></param>
		/// <returns></returns>
		public bool GetMessagesAsync(int iLimit, MessageCallback callback)
		{
			if (!_isInitialized)
				return false;

			if (client == null) return false;

			IAsyncResult ret = client.GetMessagesAsync(iLimit, SearchCallback, callback);

			// True means the request was started, not that messages arrived.
			return ret != null;

		}
		/// <summary>
		/// Search message asynchronously callback.
		/// </summary>
		/// <param name="res"></param>
		/// <param name="state"></param>
		private void SearchCallback(List<LineSharp.Common.Message> res, object state)
		{
			Exception exc = null;
			
			if (res == null)
				exc = new ArgumentNullException("res");

			// The state is the MessageCallback passed to GetMessagesAsync.
			MessageCallback cdelg = (MessageCallback)state;

			// Returns an empty list for null input, so a null result reaches the callback as an
			// empty list with an ArgumentNullException.
			List<Message> posts = GetMessages(res);
		
			if (posts == null)
				exc = new ArgumentNullException("posts");

			cdelg(posts, exc);

			posts = null;
		}
		#endregion

		#region MessageSync
		/// <summary>
		/// Get messages synchronously
		/// </summary>
		/// <param name="iLimit"></param>
		/// <returns></returns>
		public List<Message> GetMessages(int iLimit)
		{
			List<Message> lstWrap = new List<Message>();

			if (!_isInitialized)
				return lstWrap;

			if (client == null) return lstWrap;

			List<LineSharp.Common.Message> result = client.GetMessages(iLimit);
			if (result == null) return lstWrap;

			lstWrap = GetMessages(result);

			return lstWrap;
		}
		#endregion

		#endregion

		#region Private
		/// <summary>
		/// Create image from bytes.
		/// </summary>
		/// <param name="imageBytes"></param>
		/// <returns></returns>
		private Image GetPicture(byte[] imageBytes)
		{
			// The stream is left open because GDI+ reads from it for the lifetime of the Image.
			return Image.FromStream(new MemoryStream(imageBytes));
		}
		/// <summary>
		/// Fill Line contact.
		/// </summary>
		/// <param name="sender"></param>
		/// <param name="m"></param>
		private void FillLineContact(string sender, ref Message m)
		{
			if (client == null) return;
			if (m == null) return;

			try
			{
				LineSharp.Common.Contact cc = client.GetContact(sender);
				if (cc == null) return;

				// Name is kept even if the picture fetch below fails; all errors leave the message
				// usable.
				m.Name = cc.Name;

				byte[] b = client.GetPicture(cc.Picture);
				if (b == null) return;

				m.Picture = GetPicture(b);

				b = null; cc = null;
			}
			catch
			{
			}
		}

		private void Line_OnPinVerified(LineSharp.Result result, string verifier)
		{
			if (client == null) return;

			// Unsubscribed before acting, so each PIN prompt gets its handler run once; the
			// handler is added again per prompt in Line_OnLogin.
			client.OnPinVerified -= new LineClient.PinVerifiedEvent(Line_OnPinVerified);
			if (result == Result.SUCCESS)
			{
				DisposeMessagePin();
				client.TokenLogin(verifier);
			}
		}

		private void Line_OnLogin(LineSharp.Result result)
		{
			if (client == null) return;

			if (result == Result.SUCCESS)
			{
				_accessToken = client.AccessKey;
				_isInitialized = true;

				if (Connected != null) Connected(this, new EventArgs());
			}
			else if (result == Result.REQUIRED_PIN_CODE)
			{
				if (ShowMessagePin())
				{
					client.OnPinVerified += new LineClient.PinVerifiedEvent(Line_OnPinVerified);
					client.VerifyPin();
				}
			}
			else
			{
				_isInitialized = false;
			}
		}

		private bool ShowMessagePin()
		{
			// Only one PIN window exists at a time; any earlier one is closed first.
			DisposeMessagePin();

			if (client == null) return false;

			frmMessage = new PinMessage();
			frmMessage.PIN = client.Pin.ToString();
			frmMessage.Show();
			TelneRel.Functions.SystemInfo.LibSystem.ShortWaitMsec(1000.0);
			return true;
		}
		private void DisposeMessagePin()
		{
			if (frmMessage == null) return;

			if (frmMessage.IsDisposed) return;
			
			frmMessage.Dispose();
			frmMessage = null;
		}
		/// <summary>
		/// Load media types to create handlers based on the attribute type applied to each Media descendant.
		/// </summary>
		private void LoadMediaTypes()
		{
			medias = new Dictionary<ContentType, Type>();
			try
			{
				Type[] tt = this.GetType().Assembly.GetTypes();
				if (tt == null) return;

				foreach (Type t in tt)
				{
					// Activator.CreateInstance cannot build abstract types or interfaces.
					if (t.IsAbstract | t.IsInterface)
						continue;

					// Inherited attributes count, so a subclass of a registered media type is also
					// picked up; only the first attribute is used.
					object[] obj = t.GetCustomAttributes(typeof(MediaAttribute), true);
					if (obj == null || obj.Length == 0)
						continue;

					MediaAttribute ffa = obj[0] as MediaAttribute;
					if (ffa == null)
						continue;

					// A second type with the same MediaType makes Add throw; the empty catch then
					// ends the scan, so types after it are not registered.
					medias.Add(ffa.MediaType, t);
					ffa = null;
				}
				tt = null;
			}
			catch
			{
			}
			finally { }
		}
		/// <summary>
		/// Get media from Line Message.
		/// </summary>
		/// <param name="obj"></param>
		/// <returns></returns>
		private Media GetMedia(LineSharp.Common.Message obj)
		{
			Media m = null;
			if (obj == null) return m;
			// Media is built only when the message has content or a content preview.
			if (!obj.HasContent && obj.ContentPreview == null) return m;

			m = CreateMedia(obj.ContentType);
			if (m == null) return m;

			m.Set(obj);

			return m;
		}
		/// <summary>
		/// Create media based on the Media Type.
		/// </summary>
		/// <param name="sType"></param>
		/// <returns></returns>
		private Media CreateMedia(ContentType sType)
		{
			Media m = null;
			
			if (medias == null || medias.Count == 0) return m;
			if (sType == ContentType.NONE) return m;

			try
			{
				if (!medias.ContainsKey(sType)) return m;

				Type t = medias[sType];
				if (t == null) return m;

				// Needs a public parameterless constructor; a type not deriving from Media gives
				// null.
				m = Activator.CreateInstance(t) as Media;
				t = null; 
			}
			catch
			{
				m = null;
			}

			return m;
		}
		/// <summary>
		/// Transform Line message into generic form.
		/// </summary>
		/// <param name="obj"></param>
		/// <returns></returns>
		private Message GetMessage(LineSharp.Common.Message obj)
		{
			Message m = null;
			if (obj == null) return m;

			try
			{
				m = new Message();
				m.Guid = obj.MessageId;
				if(!string.IsNullOrEmpty(obj.Sender))
					FillLineContact(obj.Sender, ref m);
				// The time of conversion, not the time the message was sent.
				m.Datetime = DateTime.Now;
				m.Text = obj.Text;

				m.Media = this.GetMedia(obj);
			}
			catch
			{
				m = null;
			}

			return m;
		}
		/// <summary>
		/// Transform Line messages into generic form.
		/// </summary>
		/// <param name="result"></param>
		/// <returns></returns>
		private List<Message> GetMessages(List<LineSharp.Common.Message> result)
		{
			List<Message> lm = new List<Message>();

			if (result == null) return lm;

			try
			{
				foreach (LineSharp.Common.Message current in result)
				{
					if (current == null) continue;

					// A message that fails conversion is skipped; the rest are still returned.
					Message m = GetMessage(current);
					if (m == null) continue;
					lm.Add(m); m = null;
					// Waits 1 ms per message, so 50 messages add at least 50 ms.
					LibSystem.ShortWaitMsec(1);
				}
			}
			catch
			{
				// An exception during the loop discards every message converted so far.
				lm = new List<Message>();
			}

			return lm;
		}
		#endregion
	}
}
