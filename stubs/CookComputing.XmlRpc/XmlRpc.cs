// Stand-in for the XML-RPC.NET library (CookComputing.XmlRpc), which no package source serves.
// Only the members 011 calls: XmlRpcProxyGen.Create<T>(url) makes a RealProxy that posts each
// call as an XML-RPC methodCall over HTTP and reads the typed reply or the fault.
using System;
using System.Collections;
using System.Globalization;
using System.IO;
using System.Net;
using System.Reflection;
using System.Runtime.Remoting.Messaging;
using System.Runtime.Remoting.Proxies;
using System.Text;
using System.Xml;

namespace CookComputing.XmlRpc
{
    /// <summary>
    /// Turns calls on an interface into XML-RPC requests: Create&lt;T&gt; wraps a RealProxy whose
    /// Invoke reads the method's XmlRpcMethodAttribute, and Call writes the arguments, posts them
    /// over HTTP and maps the reply or fault back to the method's return type, with TrapErrors
    /// turning any failure into a default result.
    /// </summary>
    public interface IXmlRpcProxy
    {
    }

    [AttributeUsage(AttributeTargets.Method)]
    public class XmlRpcMethodAttribute : Attribute
    {
        public XmlRpcMethodAttribute(string method) { Method = method; }
        public string Method { get; private set; }
    }

    public class XmlRpcStruct : Hashtable
    {
    }

    [Serializable]
    public class XmlRpcFaultException : Exception
    {
        /// <summary>
        /// Here only the message carries the fault code and string, while the library's exception
        /// also exposes them as FaultCode and FaultString properties.
        /// </summary>
        public XmlRpcFaultException(int faultCode, string faultString)
            : base("Server returned a fault exception: [" + faultCode + "] " + faultString)
        {
        }
    }

    public static class XmlRpcProxyGen
    {
        /// <summary>When set, a failed call returns the default of its return type and the error is kept in LastTrappedServerError.</summary>
        public static bool TrapErrors { get; set; }
        public static Exception LastTrappedServerError { get; private set; }

        public static T Create<T>(string url)
        {
            return (T)new Proxy(typeof(T), url).GetTransparentProxy();
        }

        class Proxy : RealProxy
        {
            readonly string url;

            public Proxy(Type type, string url) : base(type) { this.url = url; }

            public override IMessage Invoke(IMessage msg)
            {
                var call = (IMethodCallMessage)msg;
                var method = (MethodInfo)call.MethodBase;
                var attr = (XmlRpcMethodAttribute)Attribute.GetCustomAttribute(method, typeof(XmlRpcMethodAttribute));
                if (attr == null)
                    return new ReturnMessage(new NotSupportedException(method.Name + " is not an XML-RPC method"), call);
                try
                {
                    return new ReturnMessage(Call(attr.Method, call.Args, method.ReturnType), null, 0, call.LogicalCallContext, call);
                }
                catch (Exception ex)
                {
                    if (!TrapErrors)
                        return new ReturnMessage(ex, call);
                    LastTrappedServerError = ex;
                    Type rt = method.ReturnType;
                    return new ReturnMessage(rt.IsValueType && rt != typeof(void) ? Activator.CreateInstance(rt) : null, null, 0, call.LogicalCallContext, call);
                }
            }

            object Call(string name, object[] args, Type returnType)
            {
                var sb = new StringBuilder("<?xml version=\"1.0\"?><methodCall><methodName>");
                sb.Append(Esc(name)).Append("</methodName><params>");
                foreach (object a in args)
                {
                    sb.Append("<param>");
                    WriteValue(sb, a);
                    sb.Append("</param>");
                }
                sb.Append("</params></methodCall>");
                byte[] body = Encoding.UTF8.GetBytes(sb.ToString());

                var req = (HttpWebRequest)WebRequest.Create(url);
                req.Method = "POST";
                req.ContentType = "text/xml";
                req.ServicePoint.Expect100Continue = false;
                req.ContentLength = body.Length;
                using (Stream s = req.GetRequestStream())
                    s.Write(body, 0, body.Length);

                var doc = new XmlDocument { PreserveWhitespace = true };
                using (var resp = (HttpWebResponse)req.GetResponse())
                using (Stream s = resp.GetResponseStream())
                    doc.Load(s);

                XmlElement fault = (XmlElement)doc.SelectSingleNode("/methodResponse/fault/value");
                if (fault != null)
                {
                    var f = (XmlRpcStruct)ReadValue(fault);
                    throw new XmlRpcFaultException(Convert.ToInt32(f["faultCode"]), (string)f["faultString"]);
                }
                XmlElement value = (XmlElement)doc.SelectSingleNode("/methodResponse/params/param/value");
                if (value == null)
                    throw new XmlException("methodResponse holds neither a fault nor a value");
                return returnType == typeof(void) ? null : ToType(ReadValue(value), returnType);
            }

            static string Esc(string s)
            {
                return System.Security.SecurityElement.Escape(s);
            }

            /// <summary>
            /// Only string, int, double and byte[] arguments are written here, and anything else,
            /// null included, throws NotSupportedException, while the library also serializes
            /// values such as booleans, dates, arrays and structs.
            /// </summary>
            static void WriteValue(StringBuilder sb, object a)
            {
                sb.Append("<value>");
                if (a is string)
                    sb.Append("<string>").Append(Esc((string)a)).Append("</string>");
                else if (a is int)
                    sb.Append("<i4>").Append(((int)a).ToString(CultureInfo.InvariantCulture)).Append("</i4>");
                else if (a is double)
                    sb.Append("<double>").Append(((double)a).ToString("R", CultureInfo.InvariantCulture)).Append("</double>");
                else if (a is byte[])
                    sb.Append("<base64>").Append(Convert.ToBase64String((byte[])a)).Append("</base64>");
                else
                    throw new NotSupportedException("XML-RPC argument of type " + (a == null ? "null" : a.GetType().Name));
                sb.Append("</value>");
            }

            static XmlElement FirstElement(XmlNode n)
            {
                foreach (XmlNode c in n.ChildNodes)
                    if (c is XmlElement)
                        return (XmlElement)c;
                return null;
            }

            static object ReadValue(XmlElement value)
            {
                XmlElement e = FirstElement(value);
                if (e == null)
                    return value.InnerText;     // a value with no type element is a string
                string t = e.InnerText;
                switch (e.Name)
                {
                    case "string": return t;
                    case "i4":
                    case "int": return int.Parse(t.Trim(), CultureInfo.InvariantCulture);
                    case "double": return double.Parse(t.Trim(), CultureInfo.InvariantCulture);
                    case "boolean": return t.Trim() == "1";
                    case "base64": return Convert.FromBase64String(t.Trim());
                    case "dateTime.iso8601": return DateTime.ParseExact(t.Trim(), "yyyyMMdd'T'HH:mm:ss", CultureInfo.InvariantCulture);
                    case "array":
                        var items = new ArrayList();
                        XmlElement data = FirstElement(e);
                        if (data != null)
                            foreach (XmlNode v in data.ChildNodes)
                                if (v is XmlElement)
                                    items.Add(ReadValue((XmlElement)v));
                        return items.ToArray();
                    case "struct":
                        var st = new XmlRpcStruct();
                        foreach (XmlNode m in e.ChildNodes)
                            if (m is XmlElement)
                                st[m["name"].InnerText] = ReadValue(m["value"]);
                        return st;
                }
                throw new XmlException("unknown XML-RPC type <" + e.Name + ">");
            }

            static object ToType(object v, Type t)
            {
                if (t.IsInstanceOfType(v))
                    return v;
                if (t == typeof(double) && v is int)
                    return (double)(int)v;
                if (t.IsArray && v is object[])
                {
                    var src = (object[])v;
                    Array a = Array.CreateInstance(t.GetElementType(), src.Length);
                    for (int i = 0; i < src.Length; i++)
                        a.SetValue(ToType(src[i], t.GetElementType()), i);
                    return a;
                }
                throw new InvalidCastException("XML-RPC reply of type " + v.GetType().Name + " where " + t.Name + " is expected");
            }
        }
    }
}
