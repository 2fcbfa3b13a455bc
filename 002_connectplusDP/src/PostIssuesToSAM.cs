/*
 * Reports support issues from a local database table to a remote license server as XML and records
 * each server reply back in the database. The constructor loads the license number, product code
 * and customer id, derives the product and version ids and the hashed identity, and builds the
 * endpoint URL. All of these are kept in static fields, so the most recently constructed instance
 * sets them for every instance. PostToSam then sends one request per issue row through postRequest
 * and stores the returned status and support id. postError first inserts a new issue row and then
 * runs PostToSam, but only while dopost is true.
 */
using Datalayer;
using Newtonsoft.Json;
using Newtonsoft.Json.Linq;
using System;
using System.Collections.Generic;
using System.Data;
using System.IO;
using System.Net;
using System.Security.Cryptography;
using System.Text;
using System.Windows;
using System.Xml;
using System.Net.Http;

namespace connectplusDP
{
    public class PostIssuesToSAM
    {
        private static string orderNo  { get; set; }
        private static string skewCode { get; set; }
        private static string eIdentity { get; set; }
        private static string identity { get; set; }
        private static string baseURL { get; set; }
        private static string baseURL1 { get; set; }
        private static string urlstr { get; set; }

        private static string custId { get; set; }
        private static string prodId { get; set; }
        private static string verId { get; set; }
        private static string supportsts { get; set; }
        private static string severityId { get; set; }
        private static string priorityId { get; set; }

        private static string sId { get; set; }
        private static string dbname { get; set; }
        private static string productname { get; set; }
        private static string response { get; set; }

        /// <summary>
        /// Data access object bound to the product name; every database call, and the MD5 used for
        /// eIdentity, goes through it.
        /// </summary>
        private dashBoardDataLayer dc;

        /// <summary>
        /// Global switch checked only by postError; setting it false stops new error rows from
        /// being written and posted, while direct PostToSam calls still run.
        /// </summary>
        public static bool dopost = true;

        
        public PostIssuesToSAM(string db, string pname)
        {
            // Any failure here is swallowed, leaving fields not yet reached at their previous
            // values (null on first use), which PostToSam then concatenates as they are.
            try
            {
                dbname = db;
                productname = pname;
                dc = new dashBoardDataLayer(productname);

                /// Fetching customer Details
                foreach (DataRow r in dc.getSAMPostDetails(dbname, "CUST").Rows)
                {
                    // When several CUST rows come back, each overwrites these values, so the last
                    // row wins; hyphens are stripped, e.g. license "12-34-56" becomes "123456".
                    orderNo = r["MSM_RAD_LIC_NO"].ToString().Replace("-", "");
                    skewCode = dc.decrypt(r["MSM_PROD_CODE"].ToString());
                    custId = r["MSM_CUSTOMERID"].ToString();
                }

                // The name is upper-cased here, so "rpos7" and "RPOS7" match alike; any product
                // other than RPOS7 or RPOS6 gets the 200-06.0 ids.
                if (productname.ToUpper() == "RPOS7")
                {
                    prodId = "500-07.0";
                    verId = "7000";
                }
                else if (productname.ToUpper() == "RPOS6")
                {
                    prodId = "500-06.5";
                    // Only RPOS6 reads its version id from the database; the other branches use
                    // fixed values.
                    verId = dc.getVersionId(dbname);
                }
                else 
                {
                    prodId = "200-06.0";
                    verId = "6000";
                }

                // identity is the stripped license number followed by the decrypted product code;
                // its upper-cased hash is sent alongside it as eidendity.
                identity = orderNo + skewCode;
                eIdentity = dc.getMD5(identity).ToUpper();

                baseURL = dc.getServerPath() + "/license_module/post_product_issues.php";

                

            }
            catch (Exception )
            {
               
            }

        }

        /// <summary>
        /// Requires the constructor to have set identity, eIdentity, custId and baseURL; the header
        /// part of the XML is built once and reused as the prefix of every row's message.
        /// </summary>
        public void PostToSam() {
            try
            {
                baseURL1 = "<POST_POS_ISSUE>";
                baseURL1 = baseURL1 + "<idendity>" + identity + "</idendity>";
                baseURL1 = baseURL1 + "<eidendity>" + eIdentity + "</eidendity>";
                baseURL1 = baseURL1 + "<customer_id>" + custId + "</customer_id>";

                /// Fetching customer issue Details
                foreach (DataRow r in dc.getSAMPostDetails(dbname, "SAM").Rows)
                {
                    sId = r["id"].ToString();

                    // Status words are compared case-insensitively; anything not listed, including
                    // an empty value, falls back to T3, the same code as PENDING SUPPORT.
                    if (r["status"].ToString().ToUpper() == "PENDING DEVELOPER")
                    {
                        supportsts = "T2";
                    }
                    else if (r["status"].ToString().ToUpper() == "PENDING SUPPORT")
                    {
                        supportsts = "T3";
                    }
                    else if (r["status"].ToString().ToUpper() == "PENDING CUSTOMER")
                    {
                        supportsts = "T4";
                    }
                    else if (r["status"].ToString().ToUpper() == "PENDING DEV SUPPORT")
                    {
                        supportsts = "T17";
                    }
                    else
                    {
                        supportsts = "T3";
                    }

                    // Severity and priority have no fallback branch, so an unlisted value leaves
                    // severityId or priorityId as set by an earlier row or earlier call, or null
                    // if never set.
                    if (r["severity"].ToString().ToUpper() == "CRASH")
                    {
                        severityId = "1";
                    }
                    else if (r["severity"].ToString().ToUpper() == "BLOCK")
                    {
                        severityId = "2";
                    }
                    else if (r["severity"].ToString().ToUpper() == "MAJOR")
                    {
                        severityId = "3";
                    }
                    else if (r["severity"].ToString().ToUpper() == "MINOR")
                    {
                        severityId = "4";
                    }
                    else if (r["severity"].ToString().ToUpper() == "FEATURE")
                    {
                        severityId = "5";
                    }

                    if (r["priority"].ToString().ToUpper() == "IMMEDIATE")
                    {
                        priorityId = "1";
                    }
                    else if (r["priority"].ToString().ToUpper() == "URGENT")
                    {
                        priorityId = "2";
                    }
                    else if (r["priority"].ToString().ToUpper() == "HIGH")
                    {
                        priorityId = "3";
                    }
                    else if (r["priority"].ToString().ToUpper() == "MINOR")
                    {
                        priorityId = "4";
                    }
                    else if (r["priority"].ToString().ToUpper() == "NORMAL")
                    {
                        priorityId = "5";
                    }

                    urlstr = baseURL1 + "<trans_id>" + sId;
                    urlstr = urlstr + "</trans_id>";
                    urlstr = urlstr + "<product_id>" + prodId;
                    urlstr = urlstr + "</product_id>";
                    // Values other than the description are concatenated without XML escaping, so
                    // one containing < or & yields malformed XML.
                    urlstr = urlstr + "<complaint_code>" + r["COMPLAINT_CODE"].ToString();
                    urlstr = urlstr + "</complaint_code>";

                    // This compare is case-sensitive, unlike the constructor's, so only the exact
                    // name RPOS7 sends each row's own version; every other name sends verId.
                    if (productname == "RPOS7")
                    {
                        urlstr = urlstr + "<version>" +
                                                    r["version"].ToString() +"</version>";
                    }

                    else 
                        urlstr = urlstr + "<version>" + verId + "</version>";

                    urlstr = urlstr + "<support_status>" + supportsts;
                    urlstr = urlstr + "</support_status>";
                    urlstr = urlstr + "<severity>" + severityId;
                    urlstr = urlstr + "</severity>";
                    urlstr = urlstr + "<priority>" + priorityId;
                    urlstr = urlstr + "</priority>";
                    urlstr = urlstr + "<description>" + System.Security.SecurityElement.Escape(r["description"].ToString());
                    urlstr = urlstr + "</description>";
                    urlstr = urlstr + "<issue_datetime>" + r["issuedatetime"].ToString();
                    urlstr = urlstr + "</issue_datetime>";
                    urlstr += "</POST_POS_ISSUE>";

                    // The body is the raw XML string, sent as UTF-8 under a form content type.
                    var content = new StringContent(urlstr, Encoding.UTF8, "application/x-www-form-urlencoded");
                    var response = postRequest(baseURL, content);

                    // A non-success HTTP status records nothing, so the row is left as it was.
                    if (response.Key.IsSuccessStatusCode)
                    {
                        string result = response.Value.ReadToEnd();

                        if (result != "")
                        {
                            XmlDocument doc = new XmlDocument();
                            // Clearing the resolver stops LoadXml from fetching any external DTD
                            // or entity referenced in the reply.
                            doc.XmlResolver = null;
                            doc.LoadXml(result);

                            // The reply is turned into JSON so values can be read by path; it must
                            // have a POST_POS_RES root holding STATUS and SUPPORT_ID, otherwise
                            // SelectToken returns null and ToString throws into the outer catch.
                            string jsonText = JsonConvert.SerializeXmlNode(doc);

                            JObject json = JObject.Parse(jsonText);

                            JObject jsonvalue = JObject.Parse(json.SelectToken("POST_POS_RES").ToString());

                            //get the values

                            string status = jsonvalue.SelectToken("STATUS").ToString();
                            string sysnId = jsonvalue.SelectToken("SUPPORT_ID").ToString();

                            // Stores the sent XML with the server's status and support id against
                            // the row id; the empty-body branch below stores a fixed message and
                            // no support id instead.
                            dc.updateSAMAfterPostError(dbname, sId, urlstr, status, sysnId, 1);
                        }
                        else {
                            dc.updateSAMAfterPostError(dbname, sId, urlstr, "response is empty", "",1);
                        }


                    }

                }
            }
            catch (Exception)
            {
            }
        }


        /// <summary>
        /// The defaults map in PostToSam to severity 1, priority 3 and support status T2; callers
        /// pass the same words the database rows use, not the numeric codes.
        /// </summary>
        public void postError(string description, string severityId = "CRASH", string priorityId = "HIGH", string support_sts = "PENDING DEVELOPER")
        {
            if (dopost)
            {
                try
                {
                    //update db with the actual error details
                    string version = dc.getVersion(productname);
                    // The issue time is stored through DateTime.ToString(), so its text follows
                    // the current culture.
                    DateTime issue = DateTime.Now;
                    string attachment = "";
                    string customerId = dc.getCustId();
                    string complaint = "166";

                    // The row is written first so that PostToSam, which reads its rows back from
                    // the database, picks it up; any other rows returned for SAM are posted in the
                    // same pass.
                    dc.updateSAMBeforePostError(dbname, version, issue.ToString(), attachment,
                    priorityId, severityId, support_sts, description, customerId, "", complaint);

                    PostToSam();
                }
                catch (Exception)
                {
                }

            }
        }


        /// <summary>
        /// Returns the MD5 of the ASCII bytes of input as 32 upper-case hex digits, e.g. bytes
        /// 0x0A, 0xFF become "0AFF"; characters outside ASCII are encoded as '?' before hashing.
        /// </summary>
        public static string CreateMD5(string input)
        {
            // Use input string to calculate MD5 hash
            using (MD5 md5 = System.Security.Cryptography.MD5.Create())
            {
                byte[] inputBytes = System.Text.Encoding.ASCII.GetBytes(input);
                byte[] hashBytes = md5.ComputeHash(inputBytes);

                // Convert the byte array to hexadecimal string
                StringBuilder sb = new StringBuilder();
                for (int i = 0; i < hashBytes.Length; i++)
                {
                    sb.Append(hashBytes[i].ToString("X2"));
                }
                return sb.ToString();
            }
        }

        /// <summary>
        /// Sends content synchronously by blocking on .Result and pairs the response with a UTF-8
        /// reader over its body; on any exception it shows a message box and returns both members
        /// as null.
        /// </summary>
        public static KeyValuePair<System.Net.Http.HttpResponseMessage, StreamReader> postRequest(string URI, System.Net.Http.HttpContent content)
        {
            try
            {
                using (var client = new HttpClient())
                {
                    // 150000 ms is a 150-second limit for the whole request.
                    client.Timeout = TimeSpan.FromMilliseconds(150000);
                    // Without this, the client may send an Expect: 100-continue header and wait
                    // for the server's go-ahead before sending the body.
                    client.DefaultRequestHeaders.ExpectContinue = false;
                    var response = client.PostAsync(URI, content).Result;

                    var reader = new StreamReader(response.Content.ReadAsStreamAsync().Result, Encoding.UTF8);

                    return new KeyValuePair<HttpResponseMessage, StreamReader>(response, reader);
                }
            }
            catch (WebException )
            {
                MessageBox.Show("Cannot Connect to Server! Please check your Internet Connection", "Error",
                    MessageBoxButton.OK, MessageBoxImage.Error);
                return new KeyValuePair<HttpResponseMessage, StreamReader>(null, null);
            }
            catch (Exception )
            {
                // Failures surfacing through .Result arrive wrapped in AggregateException rather
                // than WebException, so this branch is the one that normally runs.
                MessageBox.Show("Cannot Connect to Server! Please check your Internet Connection", "Error",
                   MessageBoxButton.OK, MessageBoxImage.Error);
                return new KeyValuePair<HttpResponseMessage, StreamReader>(null, null);
            }
        }

    }
}
