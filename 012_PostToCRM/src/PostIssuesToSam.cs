/*
 * Reports application problems to a remote support system over HTTP. The constructor fills static
 * fields with product, order and identity data. postError wraps a description in an issueDetail
 * and passes it to PostToSam, which builds an XML request from that issue and those fields.
 * MakeRequest POSTs the XML, and the response is parsed for a status and support id. Every stage
 * catches its own exceptions and only logs them, so no failure reaches the caller.
 */
using System;
using System.Linq;
using System.Text;
using System.Net;
using System.IO;
using System.Xml;
using System.Reflection;
using log4net;

// Notes: Pending Developer = T2 || Pending Support = T3
// Pending Customer = T4 || Pending Dev Support = T17
//
namespace PostToCRM
{
    /// <summary>
    /// Carries one issue from postError to PostToSam; status is the readable support status that
    /// PostToSam turns into a code.
    /// </summary>
    public class issueDetail
    {
        public string status { get; set; }
        public PostIssuesToSAM.severity severity { get; set; }
        public PostIssuesToSAM.priority priority { get; set; }
        public string complaint_code { get; set; }
        public string description { get; set; }
        public DateTime issuedatetime { get; set; }
    }

    public  class PostIssuesToSAM
    {
        // logger
        private static readonly ILog log = LogManager.GetLogger(MethodBase.GetCurrentMethod().DeclaringType);
        /// <summary>
        /// Static switch that silences postError for every instance; PostToSam called directly
        /// ignores it.
        /// </summary>
        public static bool dopost = true;
        /// <summary>
        /// Aliases share numbers, so critical and crash both send 1, and Error_Message and major
        /// both send 3.
        /// </summary>
        public enum severity
        {
            crash = 1,
            block = 2,
            major = 3,
            minor = 4,
            feature = 5,
            critical = crash,
            Error_Message = major
        };
        /// <summary>
        /// As with severity, HIGH_Very sends 2 and low sends 5, the same numbers as urgent and
        /// normal.
        /// </summary>
        public enum priority
        {
            immediate = 1,
            urgent = 2,
            high = 3,
            minor = 4,
            normal = 5,
            HIGH_Very = urgent,
            low = normal
        };
        private post_data_layer.postDataLayer dc;
        /// <summary>
        /// These properties are static, so all instances share one set and the most recent
        /// constructor call decides what every later post sends.
        /// </summary>
        static string orderNo { get; set; }
        static string skewCode { get; set; }
        static string eIdentity { get; set; }
        static string identity { get; set; }

        static string baseURL { get; set; }
        static string baseURL1 { get; set; }
        static string urlstr { get; set; }
        static string custId { get; set; }
        static string prodId { get; set; }
        static string baseprodId { get; set; }
        static string verId { get; set; }
        static string supportsts { get; set; }
        static int severityId { get; set; }
        static int priorityId { get; set; }
        static string sId { get; set; }
        static string dbname { get; set; }
      
        static string productname { get; set; }
        static string response { get; set; }

        /// <summary>
        /// An exception here is logged and swallowed, leaving the object built with whatever static
        /// fields were set before the failure; for example, a null pname throws at the first
        /// ToUpper and leaves identity and baseURL unchanged.
        /// </summary>
        public PostIssuesToSAM(string pname, string cid, string ordno, string skwcode, string Version, string gftserverpath, string prod_Id)
        {
            try
            {
                productname = pname;
                orderNo = ordno;
                skewCode = skwcode;
                custId = cid;
                prodId = prod_Id;
                // Matching ignores case here; only RPOS6 uses the Version argument, and any
                // unrecognised name falls to the 200-06.0 base product.
                if (productname.ToUpper() == "RPOS7")
                {
                    baseprodId = "500-07.0";
                    verId = "7000";
                }
                else if (productname.ToUpper() == "RPOS6")
                {
                    baseprodId = "500-06.5";
                    verId = Version;
                }
                else
                {
                    baseprodId = "200-06.0";
                    verId = "6000";
                }
                // Dashes are removed before the skew code is appended, so order "12-34" with skew
                // "AB" gives "1234AB".
                identity = orderNo.Replace("-", "") + skewCode;
                dc = new post_data_layer.postDataLayer(pname);
                // The upper-cased hash from the data layer is sent next to the plain identity as
                // eidendity.
                eIdentity = dc.getMD5(identity).ToUpper();
                // gftserverpath is joined with no separator check, so it must not end with a slash
                // or the URL gets a double one.
                baseURL = gftserverpath + "/license_module/post_product_issues.php";
            }
            catch (Exception e)
            {
                log.Error(e.Message);
            }
        }

        /// <summary>
        /// Every issue sent this way uses complaint code 166 and the local time of the call.
        /// </summary>
        public void postError(string description,PostIssuesToSAM.severity Severity,PostIssuesToSAM.priority Priority, string support_sts = "PENDING DEVELOPER")
        {
            if (dopost)
            {
                try
                {
                    string Issue_Id = "166";
                    issueDetail issue = new issueDetail();
                    issue.description = description;
                    issue.severity = Severity;
                    issue.priority = Priority;
                    issue.status = support_sts;
                    issue.complaint_code = Issue_Id;
                    issue.issuedatetime = DateTime.Now;
                    PostToSam(issue);
                }
                catch (Exception e)
                {
                    log.Error(e.Message);
                }
            }
        }

        public void PostToSam(issueDetail issue)
        {
            try
            { 
                baseURL1 = "<POST_POS_ISSUE>";
                baseURL1 += "<idendity>" + identity + "</idendity>";
                baseURL1 += "<eidendity>" + eIdentity + "</eidendity>";
                baseURL1 += "<customer_id>" + custId + "</customer_id>";
                // Matching ignores case, and any unrecognised status falls back to T3, the same
                // code as PENDING SUPPORT.
                if (issue.status.ToUpper() == "PENDING DEVELOPER")
                {
                    supportsts = "T2";
                }
                else if (issue.status.ToString().ToUpper() == "PENDING SUPPORT")
                {
                    supportsts = "T3";
                }
                else if (issue.status.ToString().ToUpper() == "PENDING CUSTOMER")
                {
                    supportsts = "T4";
                }
                else if (issue.status.ToString().ToUpper() == "PENDING DEV SUPPORT")
                {
                    supportsts = "T17";
                }
                else
                    supportsts = "T3";
                // The enum's number is what is sent, so severity.critical becomes 1 and
                // priority.low becomes 5.
                severityId = (int)issue.severity;
                priorityId = (int)issue.priority;
                
                // Values other than the description are concatenated into the XML exactly as given, with no escaping.
                urlstr = baseURL1 + "<trans_id>" + sId + "</trans_id>";
                urlstr += "<product_id>" + prodId + "</product_id>";
                urlstr += "<complaint_code>" + issue.complaint_code.ToString() + "</complaint_code>";
                if (productname == "RPOS7")
                    urlstr += "<version>" + verId + "</version>";
                else
                    urlstr += "<version>" + verId + "</version>";
                urlstr += "<support_status>" + supportsts + "</support_status>";
                urlstr += "<severity>" + severityId + "</severity>";
                urlstr += "<priority>" + priorityId + "</priority>";
               
                urlstr += "<base_product_id>" + baseprodId + "</base_product_id>";
                // SecurityElement.Escape turns the characters < > & " and ' into entities, so the
                // description cannot break the element structure.
                urlstr += "<description>" + System.Security.SecurityElement.Escape(issue.description.ToString()) + "</description>";
                // DateTime.ToString uses the current culture, so the date format sent depends on
                // the machine's settings.
                urlstr += "<issue_datetime>" + issue.issuedatetime.ToString() + "</issue_datetime>";
                urlstr += "</POST_POS_ISSUE>";

                // Submit request
                using (HttpWebResponse result = MakeRequest(baseURL, urlstr))
                // Classic streamReader code
                using (StreamReader sr = new StreamReader(result.GetResponseStream(), System.Text.Encoding.UTF8))
                {

                // Read all text
                String final_result = sr.ReadToEnd().ToString();
            
                //Now parse the final_result using XmlReader
                // create xmldocument to load xmlstring
                if (result.StatusCode == HttpStatusCode.OK)
                {
                    // LoadXml throws on a body that is not well-formed XML; the outer catch then
                    // logs the message.
                    XmlDocument auXml = new XmlDocument();
                    auXml.LoadXml(final_result);

                    // Each POST_POS_RES element is logged on its own line; if a STATUS or
                    // SUPPORT_ID child is missing, Item(0) is null and reading InnerText throws.
                    foreach (XmlNode auNode in auXml.GetElementsByTagName("POST_POS_RES")) // root node tagname.SelectNodes("<node name>")
                    {
                        // retrive the value from each node into variables
                        string status = auNode.SelectNodes("STATUS").Item(0).InnerText;
                        string support_id = auNode.SelectNodes("SUPPORT_ID").Item(0).InnerText;
                        log.Info("Issue posted to SAM. Issue id : " + support_id + "Issue Description : " + issue.description + "Status : " + status);
                    }
                }
                else
                {
                    // GetResponse throws a WebException for error statuses, and MakeRequest
                    // returns null in that case, so this branch runs only for non-OK success codes
                    // such as 201.
                    log.Info("Issue posted failed. Error Message " + result.StatusCode.ToString() + " " + result.StatusDescription );
                }
                }



            }
            catch (Exception e)
            {
                log.Error(e.Message);
            }
        }



        /// <summary>
        /// On any failure this logs and returns null, so a caller must be ready for a null
        /// response.
        /// </summary>
        private static HttpWebResponse MakeRequest(string url, string postArgument, bool isfile = false)
        {
            try
            {
                // Create webRequest			
                HttpWebRequest webRequest = (HttpWebRequest)WebRequest.Create(url);
                webRequest.Method = "POST";
                // When isfile is false, no content type is set on the request.
                if (isfile)
                {
                    webRequest.ContentType = "multipart/form-data;";
                }
                Stream postData = webRequest.GetRequestStream();

                // Write stream
                string strData = string.Format("arg1={0}", postArgument);
                byte[] byteData = System.Text.Encoding.UTF8.GetBytes(strData);
                postData.Write(byteData, 0, byteData.Length);
                postData.Close();

                // Submit request
                return (HttpWebResponse)webRequest.GetResponse();
            }
            catch (Exception e)
            {
                log.Error(e.Message);
                return null;
            }
        }
        /// <summary>
        /// ASCII encoding turns any non-ASCII character into '?' before hashing, so inputs that
        /// differ only in such characters give the same hash.
        /// </summary>
        public static string CreateMD5(string input)
        {
            // Use input string to calculate MD5 hash
            using (System.Security.Cryptography.MD5 md5 = System.Security.Cryptography.MD5.Create())
            {
                // Convert the input string to a byte array and compute the hash.
                byte[] inputBytes = System.Text.Encoding.ASCII.GetBytes(input);
                byte[] hashBytes = md5.ComputeHash(inputBytes);

                // Create a new Stringbuilder to collect the bytes
                // and create a string.
                StringBuilder sb = new StringBuilder();

                // Loop through each byte of the hashed data 
                // and format each one as a hexadecimal string.
                for (int i = 0; i < hashBytes.Length; i++)
                {
                    // "X2" gives two uppercase hex digits per byte, so the 16-byte MD5 becomes a
                    // 32-character string and byte 10 appears as "0A".
                    sb.Append(hashBytes[i].ToString("X2"));
                }

                // Return the hexadecimal string.
                return sb.ToString();
            }
        }

    }



}
