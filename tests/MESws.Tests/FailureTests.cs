/*
 * Checks how the service reports failures. An unknown method or class, or IdentityUserInGroup
 * called with one argument, fails with code 0000-999999 and a message naming the call. A missing
 * QC item fails with 0000-200002. Fails parses a response and requires both the system and MES
 * messages to contain the expected text.
 */
using System.Data;
using System.Xml;
using velvaNex.Base;
using Xunit;

namespace MESws.Tests
{
    /// <summary>A failing call comes back as the fail response with code and message, and the service goes on.</summary>
    [Collection("service")]
    public class FailureTests
    {
        readonly Service ws;
        public FailureTests(Service ws) { this.ws = ws; }

        static void Fails(object response, string code, string message)
        {
            XmlDocument doc = Service.Xml(response);
            // The response must report failure before its code and messages are compared.
            Assert.False(iMESComXML.chkExecutionSuccess(doc));
            Assert.Equal(code, iMESComXML.GetExceptionCode(doc));
            Assert.Contains(message, iMESComXML.GetExceptionSysMsg(doc));
            Assert.Contains(message, iMESComXML.GetExceptionMesMsg(doc));
        }

        [Fact]
        public void Unknown_methods_and_classes_fail_with_the_web_service_code()
        {
            var c = ws.Client();
            Fails(c.invokeSrv("wsUSR.NoSuchMethod", new object[] { "x" }), "0000-999999", "wsUSR.NoSuchMethod");
            Fails(c.invokeSrv_Session("wsXYZ.LoadLoginInfo", new object[] { "x" }), "0000-999999", "wsXYZ.LoadLoginInfo");
            Fails(c.invokeSrv("wsUSR.IdentityUserInGroup", new object[] { "only the user" }), "0000-999999", "wsUSR.IdentityUserInGroup");
        }

        [Fact]
        public void Bad_parameters_fail_with_the_code_of_their_check()
        {
            var ds = new DataSet();
            string noItem = Service.Request("FactorSerial", "F1");
            Fails(ws.Client().invokeSrv_DataSet("wsSPC.LoadVarQCItemChartData", noItem, ref ds), "0000-200002", "qcitemno Not Found!");
            // The failed call adds no tables to the DataSet passed by ref.
            Assert.Equal(0, ds.Tables.Count);
            // An empty expected message checks only the code, since every string contains the
            // empty string.
            Fails(ws.Client().invokeSrv("wsUSR.RefreshIdleTime", new object[] { "not xml" }), "0000-999999", "");
        }

        [Fact]
        public void Test_answers_the_generated_client()
        {
            // Test echoes the user name it is given after a fixed success prefix.
            Assert.StartsWith("Test successfully, UserName:IMES", ws.Client().Test("IMES"));
        }
    }
}
