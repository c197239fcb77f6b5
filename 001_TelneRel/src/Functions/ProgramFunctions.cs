using System.Collections.Generic;
using System.Net;
using System.Net.Sockets;
using System.Reflection;
using System.Windows.Forms;

namespace TelneRel.Functions
{
    /// <summary>The title a program shows: its main form's caption, else the product name.</summary>
    public static class FormFunctions
    {
        public static string GetAppTitle(Form form)
        {
            return form != null && !string.IsNullOrEmpty(form.Text) ? form.Text : Application.ProductName;
        }
    }

    /// <summary>An object's public properties as name and value text, for logs.</summary>
    public static class ObjectFunctions
    {
        public static Dictionary<string, string> PropertiesFromType(object obj)
        {
            Dictionary<string, string> properties = new Dictionary<string, string>();
            if (obj == null) return properties;
            foreach (PropertyInfo p in obj.GetType().GetProperties(BindingFlags.Public | BindingFlags.Instance))
                if (p.CanRead && p.GetIndexParameters().Length == 0)
                    properties[p.Name] = System.Convert.ToString(p.GetValue(obj, null));
            return properties;
        }
    }

    /// <summary>The machine's network addresses.</summary>
    public static class NetUtils
    {
        /// <summary>The machine's first IPv4 address; empty when it has none.</summary>
        public static string LocalIPAddress()
        {
            foreach (IPAddress ip in Dns.GetHostEntry(Dns.GetHostName()).AddressList)
                if (ip.AddressFamily == AddressFamily.InterNetwork) return ip.ToString();
            return string.Empty;
        }
    }
}
