// Stand-in for QuickBooks, reached through QBFC5Lib's QBSessionManager: only the members the
// project calls. The company file that QuickBooks has open is a small XML file whose root holds
// XxxRet elements: its path is in QB_COMPANY_FILE, else sample-company.xml beside this library.
// Each XxxQueryRq is answered with the company's elements whose names start with Xxx and end with Ret.
using System;
using System.IO;
using System.Linq;
using System.Xml.Linq;

namespace QBFC5Lib
{
	public enum ENConnectionType { ctLocalQBD, ctLocalQBDLaunchUI }

	public enum ENOpenMode { omSingleUser, omMultiUser, omDontCare }

	public interface IMsgSetResponse
	{
		string ToXMLString();
	}

	public class QBSessionManager
	{
		private class MsgSetResponse : IMsgSetResponse
		{
			public XDocument Document;
			public string ToXMLString() => Document.ToString();
		}

		private bool connected;
		private string companyFile;

		public void OpenConnection2(string appID, string appName, ENConnectionType connType)
		{
			if (string.IsNullOrEmpty(appName)) throw new ArgumentException("An application name is required.");
			connected = true;
		}

		public void BeginSession(string qbFile, ENOpenMode openMode)
		{
			if (!connected) throw new InvalidOperationException("OpenConnection must be called before BeginSession.");
			string path = qbFile;
			if (path == "") {
				path = Environment.GetEnvironmentVariable("QB_COMPANY_FILE");
				if (string.IsNullOrEmpty(path)) path = Path.Combine(Path.GetDirectoryName(typeof(QBSessionManager).Assembly.Location), "sample-company.xml");
			}
			if (!File.Exists(path)) throw new FileNotFoundException("Could not start QuickBooks: the company file is not open.", path);
			companyFile = Path.GetFullPath(path);
		}

		public void EndSession() { companyFile = null; }

		public void CloseConnection() { connected = false; }

		public string GetCurrentCompanyFileName()
		{
			if (companyFile == null) throw new InvalidOperationException("There is no open session.");
			return companyFile;
		}

		public IMsgSetResponse DoRequestsFromXMLString(string qbXMLRequest)
		{
			XElement company = XDocument.Load(GetCurrentCompanyFileName()).Root;
			XElement responses = new XElement("QBXMLMsgsRs");
			foreach (XElement request in XDocument.Parse(qbXMLRequest).Descendants().Where(e => e.Name.LocalName.EndsWith("QueryRq"))) {
				string list = request.Name.LocalName.Substring(0, request.Name.LocalName.Length - "QueryRq".Length);
				XElement[] found = company.Elements().Where(e => e.Name.LocalName.StartsWith(list) && e.Name.LocalName.EndsWith("Ret")).ToArray();
				responses.Add(new XElement(list + "QueryRs", new XAttribute("statusCode", found.Length > 0 ? "0" : "1"),
					new XAttribute("statusMessage", found.Length > 0 ? "Status OK" : "A query request did not find a matching object in QuickBooks"), found));
			}
			return new MsgSetResponse { Document = new XDocument(new XElement("QBXML", responses)) };
		}
	}
}
