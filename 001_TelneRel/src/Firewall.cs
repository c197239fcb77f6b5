/*
 * Wraps the Windows Firewall COM API to check whether the firewall is on, to add an application or
 * an open port to the current profile's allow lists, to remove a TCP port, and to open the
 * firewall control panel. Each firewall call first gets a shared manager object from
 * FirewallManager, which creates it on first use and keeps it in a static field. Firewall.Dispose
 * releases that object, and the next call creates a new one. A null manager makes the bool methods
 * return false.
 */
using System;
using System.Web;
using System.Net.Mail;
using System.Diagnostics;
using System.Management;
using System.Windows.Forms;
using System.Xml.Linq;
using System.Security.Principal;
using System.Security.Cryptography;
using System.DirectoryServices;
using Microsoft.Win32;
using NetFwTypeLib;
using TelneRel;
using System.Runtime.InteropServices;

namespace TelneRel {
    public class Firewall:IDisposable {
        /// <summary>
        /// Values 6 and 17 are the IP protocol numbers for TCP and UDP. GloballyOpenPort casts them
        /// by number into the COM enum.
        /// </summary>
        public enum NET_FW_IP_PROTOCOL {
            NET_FW_IP_PROTOCOL_TCP = 6,
            NET_FW_IP_PROTOCOL_UDP = 17
        }

        /// <summary>
        /// Cast by number into the COM enum, so the member order sets the values 0 to 3 passed
        /// through.
        /// </summary>
        public enum NET_FW_IP_VERSION {
            NET_FW_IP_VERSION_V4,
            NET_FW_IP_VERSION_V6,
            NET_FW_IP_VERSION_ANY,
            NET_FW_IP_VERSION_MAX
        }

        /// <summary>
        /// Also cast by number, so the order of members carries meaning.
        /// </summary>
        public enum NET_FW_SCOPE {
            NET_FW_SCOPE_ALL,
            NET_FW_SCOPE_LOCAL_SUBNET,
            NET_FW_SCOPE_CUSTOM,
            NET_FW_SCOPE_MAX
        }

        private const string PROGID_AUTHORIZED_APPLICATION = "HNetCfg.FwAuthorizedApplication";
        private const string PROGID_OPEN_PORT = "HNetCfg.FWOpenPort";

        public  bool IsEnabled() {
            NetFwTypeLib.INetFwMgr FwMgr = FirewallManager.Instance;
            if(FwMgr == null) return false;
            return FwMgr.LocalPolicy.CurrentProfile.FirewallEnabled;
        }
        /// <summary>
        /// Adds the executable at applicationPath to the allowed applications for any scope and IP
        /// version. An exception while creating or adding the entry returns false.
        /// </summary>
        public  bool AuthorizeApplication(string title, string applicationPath) {
            NetFwTypeLib.INetFwMgr FwMgr = FirewallManager.Instance;
            if(FwMgr == null) return false;
            try {
                Type type = Type.GetTypeFromProgID(PROGID_AUTHORIZED_APPLICATION);
                NetFwTypeLib.INetFwAuthorizedApplication auth = Activator.CreateInstance(type) as NetFwTypeLib.INetFwAuthorizedApplication;
                auth.Name = title;
                auth.ProcessImageFileName = applicationPath;
                auth.Scope = NetFwTypeLib.NET_FW_SCOPE_.NET_FW_SCOPE_ALL;
                auth.IpVersion = NetFwTypeLib.NET_FW_IP_VERSION_.NET_FW_IP_VERSION_ANY;
                auth.Enabled = true;
                FwMgr.LocalPolicy.CurrentProfile.AuthorizedApplications.Add(auth);
            } catch { return false; }
            return true;
        }
        public  bool GloballyOpenPort(string title, int portNo, Firewall.NET_FW_SCOPE scope, Firewall.NET_FW_IP_PROTOCOL protocol, Firewall.NET_FW_IP_VERSION ipVersion) {
            NetFwTypeLib.INetFwMgr FwMgr = FirewallManager.Instance;
            if(FwMgr == null) return false;
            Type type = Type.GetTypeFromProgID(PROGID_OPEN_PORT);
            NetFwTypeLib.INetFwOpenPort port = Activator.CreateInstance(type) as NetFwTypeLib.INetFwOpenPort;
            port.Name = title;
            port.Port = portNo;
            port.Scope = (NetFwTypeLib.NET_FW_SCOPE_)scope;
            port.Protocol = (NetFwTypeLib.NET_FW_IP_PROTOCOL_)protocol;
            port.IpVersion = (NetFwTypeLib.NET_FW_IP_VERSION_)ipVersion;
            try { FwMgr.LocalPolicy.CurrentProfile.GloballyOpenPorts.Add(port); } catch { return false; }
            return true;
        }
        /// <summary>
        /// Same as the full overload, but with defaults of TCP, all scopes and any IP version.
        /// </summary>
        public  bool GloballyOpenPort(string title, int portNo) {
            NetFwTypeLib.INetFwMgr FwMgr = FirewallManager.Instance;
            if(FwMgr == null) return false;
            Type type = Type.GetTypeFromProgID(PROGID_OPEN_PORT);
            NetFwTypeLib.INetFwOpenPort port = Activator.CreateInstance(type) as NetFwTypeLib.INetFwOpenPort;
            port.Name = title;
            port.Port = portNo;
            port.Protocol = NetFwTypeLib.NET_FW_IP_PROTOCOL_.NET_FW_IP_PROTOCOL_TCP;
            port.Scope = NetFwTypeLib.NET_FW_SCOPE_.NET_FW_SCOPE_ALL;
            port.IpVersion = NetFwTypeLib.NET_FW_IP_VERSION_.NET_FW_IP_VERSION_ANY;
            try { FwMgr.LocalPolicy.CurrentProfile.GloballyOpenPorts.Add(port); } catch { return false; }
            return true;
        }
        public  bool RemoveOpenPort(int portNo) {
            NetFwTypeLib.INetFwMgr FwMgr = FirewallManager.Instance;
            if(FwMgr == null) return false;
            try {
                // Removes only the TCP entry for this port, so a UDP entry on the same port stays.
                FwMgr.LocalPolicy.CurrentProfile.GloballyOpenPorts.Remove(portNo, NetFwTypeLib.NET_FW_IP_PROTOCOL_.NET_FW_IP_PROTOCOL_TCP);
            } catch { return false; }
            return true;
        }
        public  void ShowFirewallDialog(){
            // Errors are swallowed, so the caller gets no sign that the panel failed to open.
            try{Process.Start("Firewall.cpl");} catch{}
        }
        /// <summary>
        /// The manager is static, so disposing one Firewall releases it for every instance until it
        /// is created again.
        /// </summary>
        public void Dispose() {
            FirewallManager.Dispose();
        }
    }

    internal class FirewallManager {
        private const string CLSID_FIREWALL_MANAGER = "{304CE942-6E39-40D8-943A-B913C40C9CD4}";
        /// <summary>
        /// Cached across all Firewall objects. It is null until first use or after Dispose.
        /// </summary>
        private static NetFwTypeLib.INetFwMgr instance = null;
        public static NetFwTypeLib.INetFwMgr Instance {
            get {
                // If creation failed, instance stays null, so the next access tries again.
                if(instance == null) {
                    instance = GetFirewallManager();
                }
                return instance;
            }
        }
        public static void Dispose() {
            if(instance == null) return;
            // Drops the runtime wrapper's reference count to zero. The forced finalization and
            // collection then clear any lingering wrappers.
            Marshal.FinalReleaseComObject(instance);
            GC.WaitForPendingFinalizers();
            GC.Collect();
            instance = null;
        }
        private static NetFwTypeLib.INetFwMgr GetFirewallManager() {
            NetFwTypeLib.INetFwMgr objFwMgr = null;
            try {
                // A missing or failing COM class is caught and becomes a null manager.
                Type type = Type.GetTypeFromCLSID(new Guid(CLSID_FIREWALL_MANAGER));
                objFwMgr = Activator.CreateInstance(type) as NetFwTypeLib.INetFwMgr;
            } catch { objFwMgr = null; }
            return objFwMgr;
        }
    }
}
