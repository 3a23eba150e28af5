using System;
using System.Xml;
using velvaNex.Base;

namespace MESws
{
    /// <summary>Reading the request XML and building the response XML (023's iMESComXML) for wsUSR, wsSYS, wsSPC.</summary>
    public abstract class wsBase
    {
        /// <summary>The fail response: code from a MESException, else the web service's own code.</summary>
        public static string Fail(Exception ex, XmlDocument request = null)
        {
            string code = ex is iMESException.MESException mex ? mex.ErrorCode : iMESConst.defWSErrCode;
            return iMESComXML.CombineXMLResponse(Identity(request), "",
                iMESComXML.CombineXMLException(code, ex.Message, ex.Message, ex.StackTrace ?? ""), "fail", "");
        }

        public static string Success(XmlDocument request, string returnValue = "")
        {
            return iMESComXML.CombineXMLResponse(Identity(request), returnValue, "", "success", "");
        }

        static string Identity(XmlDocument request)
        {
            XmlNode n = request?.DocumentElement?.SelectSingleNode("identity");
            return n == null ? "" : n.InnerXml;
        }

        protected static XmlDocument Load(string InXml)
        {
            var doc = new XmlDocument();
            doc.LoadXml(InXml);
            return doc;
        }

        /// <summary>
        /// A request parameter's value; "Null" when absent, as the called classes take it. Read under &lt;parameter&gt;:
        /// 023's GetXMLTagValue takes the first tag of the name anywhere, which for computername is the identity's.
        /// </summary>
        protected static string Param(XmlDocument doc, string name, bool must = false)
        {
            XmlNode v = doc.DocumentElement.SelectSingleNode("parameter/" + name.ToLower() + "/value");
            if (v == null && must) throw new iMESException.MESException("0000-200002", name.ToLower() + " Not Found!");
            return v == null ? iMESConst.defString : v.InnerText;
        }
    }
}
