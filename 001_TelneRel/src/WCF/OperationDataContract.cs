/*
 * Describes one web service operation taken from a WebInvoke or WebGet attribute: its URI
 * template, HTTP method, the operation name cut out of the template, and the brace placeholders
 * found in it, each mapped to a value. The constructors call Clear and then load the attribute,
 * which parses the template into Operation and Parameters. Callers fill in parameter values, and
 * ToString substitutes them back into the template and appends a format query item. Compare and
 * CompareParameters give an ordering over such contracts.
 */
using TelneRel;
using System;
using System.Collections.Generic;
using System.Linq;
using System.ServiceModel.Web;

namespace TelneRel.WCF
{
    public class OperationDataContract : ICloneable
    {
        /// <summary>
        /// 操作和字符串参数的分隔符 "?"
        /// </summary>
        public const string OperationSep = "?";
        /// <summary>
        /// 增加参数符号 "&"
        /// </summary>
        public const string AddParameter = "&";
        /// <summary>
        /// ToString appends this as a query item whose value is the description of Format.
        /// </summary>
        public const string FormatParameter = "format=";
        /// <summary>
        /// These braces mark placeholder names in the template, both when AnalyzeUriTemplate
        /// collects them and when ToString replaces them.
        /// </summary>
        public const char SepStartParameter = '{';
        public const char SepEndParameter = '}';
        /// <summary>
        /// 原始URI地址
        /// </summary>
        public string OriginalUriPath { get; set; }
        /// <summary>
        /// 请求方法
        /// </summary>
        public HttpMethod Method { get; set; }
        /// <summary>
        /// 操作名称
        /// </summary>
        public string Operation { get; set; }
        /// <summary>
        /// URI操作的参数
        /// </summary>
        public Dictionary<string, string> Parameters { get; set; }
        /// <summary>
        /// 访问格式
        /// </summary>
        public HttpFormat Format { get; set; }
        /// <summary>
        /// 根据WebInvoke的特性来构造一个对象
        /// </summary>
        /// <param name="attr">特性</param>
        /// <param name="methodName">方法名</param>
        public OperationDataContract(WebInvokeAttribute attr, string  methodName)
        {
            // Clear runs first so that a null attribute, where loading returns at once, still
            // leaves a GET contract with an empty, non-null Parameters dictionary.
            Clear();
            LoadWebInvoke(attr, methodName);
        }
        /// <summary>
        /// 根据WebGet特性来构造一个对象
        /// </summary>
        /// <param name="attr">特性</param>
        /// <param name="methodName">方法名</param>
        public OperationDataContract(WebGetAttribute attr, string methodName)
        {
            Clear();
            LoadWebInvoke(attr, methodName);
        }
        public OperationDataContract()
        {
            Clear();
        }
        public object Clone()
        {
            // The default constructor gives ret its own empty dictionary, and the entries are
            // copied into it, so changing a clone's values leaves this instance alone; a null
            // Parameters here yields an empty one in the clone.
            OperationDataContract ret = new OperationDataContract();
            ret.OriginalUriPath = this.OriginalUriPath;
            ret.Operation = this.Operation;
            ret.Method = this.Method;
            ret.Format = this.Format;
            if (this.Parameters != null)
            {
                foreach (KeyValuePair<string, string> p in this.Parameters)
                    ret.Parameters.Add(p.Key, p.Value);
            }
            return ret;
        }
        public void Clear()
        {
            OriginalUriPath = string.Empty;
            Method = HttpMethod.Get;
            Operation = string.Empty;
            Parameters = new Dictionary<string, string>();
            Format = HttpFormat.None;
        }
        /// <summary>
        /// 根据操作得到访问URI地址
        /// </summary>
        /// <returns></returns>
        public override string ToString()
        {
            // Example: template "orders/{id}?q={q}" with id "5" and q "x" becomes "orders/5?q=x".
            // With a Format set, "&format=" plus the format's description is added, because a "?"
            // is already there.
            string Ret = OriginalUriPath;
            if (string.IsNullOrEmpty(Ret))
                return Ret;
            if (Parameters == null)
                return Ret;
            foreach (KeyValuePair<string, string> p in Parameters)
            {
                // Replace changes every occurrence of "{key}"; placeholders with no matching key
                // stay in the text as written.
                Ret = Ret.Replace(OperationDataContract.SepStartParameter + p.Key + OperationDataContract.SepEndParameter, p.Value);
            }
            if (Format != HttpFormat.None)
            {
                // The "?" test is made on the substituted text. With no parameters, the else
                // branch always adds "?" before the format item.
                if (Parameters.Count > 0)
                    Ret += (Ret.Contains(OperationDataContract.OperationSep) ? 
                        OperationDataContract.AddParameter : OperationDataContract.OperationSep) + OperationDataContract.FormatParameter + EnumDescription.GetDescription(Format);
                else
                    Ret += OperationDataContract.OperationSep + OperationDataContract.FormatParameter + EnumDescription.GetDescription(Format);
            }
            return Ret;
        }
        private void LoadWebInvoke(WebInvokeAttribute attr, string methodName)
        {
            if (attr == null) return;
            OriginalUriPath = methodName;
            // A non-empty UriTemplate takes the place of the method name as the path.
            if (!string.IsNullOrEmpty(attr.UriTemplate)) OriginalUriPath = attr.UriTemplate;
            Method = HttpMethod.Get;                                                        //默认是GET
            if (!string.IsNullOrEmpty(attr.Method))
                Method = (HttpMethod)EnumDescription.GetValue(typeof(HttpMethod), attr.Method.ToUpper());
            AnalyzeUriTemplate();
        }
        private void LoadWebInvoke(WebGetAttribute attr, string methodName)
        {
            if (attr == null) return;
            OriginalUriPath = methodName;
                if (!string.IsNullOrEmpty(attr.UriTemplate)) OriginalUriPath = attr.UriTemplate;
            // A WebGet operation is always GET, so no verb is read from the attribute.
            Method = HttpMethod.Get;                                                        //默认是GET
            AnalyzeUriTemplate();
        }
        /// <summary>
        /// 分析UriTemplate的各个部分，包括操作URI地址
        /// 操作、参数
        /// </summary>
        private void AnalyzeUriTemplate()
        {
            if (string.IsNullOrEmpty(this.OriginalUriPath)) return;
            // Example: "orders/list?page={page}" gives Operation "list", the text between the last
            // "/" before "?" and the "?", and Parameters {"page": ""}. "orders/{id}" has no "?"
            // and gives Operation "{id}", the text after the last "/".
            int pos = this.OriginalUriPath.IndexOf(OperationDataContract.OperationSep);
            int methodstart = -1;
            if (pos < 0)
            {
                methodstart = OriginalUriPath.LastIndexOf('/');
                if (methodstart < 0)
                    Operation = OriginalUriPath;
                else
                    Operation = OriginalUriPath.Substring(methodstart + 1);
            }
            else
            {
                // If no "/" comes before "?", methodstart is -1 and the operation is everything
                // before the "?".
                methodstart = OriginalUriPath.LastIndexOf('/', pos);
                Operation = OriginalUriPath.Substring(methodstart + 1, pos - methodstart - 1);
                // Only in this branch are characters that are invalid in file names and paths
                // removed from the name; the set depends on the platform.
                char[] removes = System.IO.Path.GetInvalidFileNameChars();
                foreach (char r in removes)
                    Operation = Operation.Replace(r.ToString(), string.Empty);
                removes = System.IO.Path.GetInvalidPathChars();
                foreach (char r in removes)
                    Operation = Operation.Replace(r.ToString(), string.Empty);
            }
            // Found parameters start with empty values; a name seen twice is kept once, and "{}"
            // adds nothing.
            Parameters = new Dictionary<string, string>();
            int start = -1;
            while (true)
            {
                start = OriginalUriPath.IndexOf(OperationDataContract.SepStartParameter, start + 1);
                if (start < 0) return;
                // The search for "}" starts at the "{". If none follows, IndexOf gives -1, which
                // is below start, so the scan ends and an unclosed placeholder is dropped.
                int end = OriginalUriPath.IndexOf(OperationDataContract.SepEndParameter, start); 
                if (end < start) return;
                string parameter = OriginalUriPath.Substring(start + 1, end - start - 1);
                if (!string.IsNullOrEmpty(parameter))
                {
                    if (!Parameters.ContainsKey(parameter))
                        Parameters.Add(parameter, string.Empty);
                }
            }
        }
        /// <summary>
        /// Orders by Format, then Method, then Operation, then OriginalUriPath, then parameters; a
        /// null contract sorts before a non-null one, and two nulls are equal.
        /// </summary>
        public static int Compare(OperationDataContract a, OperationDataContract b)
        {
            if (a == null & b != null) return -1;
            if (b == null & a != null) return 1;
            if (a == null & b == null) return 0;
            int rt = 0;
            rt = a.Format.CompareTo(b.Format);
            if (rt != 0) return rt;
            rt = a.Method.CompareTo(b.Method);
            if (rt != 0) return rt;
            rt = String.Compare(a.Operation, b.Operation);
            if (rt != 0) return rt;
            rt = String.Compare(a.OriginalUriPath, b.OriginalUriPath);
            if (rt != 0) return rt;
            rt = CompareParameters(a.Parameters, b.Parameters);
            return rt;
        }
        public static int CompareParameters(Dictionary<string, string> a, Dictionary<string, string> b)
        {
            int rt = 0;
            if (a == null & b != null) return -1;
            if (b == null & a != null) return 1;
            if (a == null & b == null) return 0;
            // A dictionary with more entries sorts first. With equal counts, a's keys are walked
            // in its enumeration order: a key missing from b returns 1; otherwise the first
            // differing value decides.
            if (a.Count > b.Count) return -1;
            if (a.Count < b.Count) return 1;
            foreach (string key in a.Keys)
            {
                if (!b.ContainsKey(key)) return 1;
                rt = String.Compare(a[key], b[key]);
                if (rt != 0) return rt;
            }
            return rt;
        }
    }
}
