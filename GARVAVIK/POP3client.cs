/*
 * Speaks POP3 over a TcpClient: each command method writes one CRLF-terminated line and returns
 * the server's reply text, or a message when the state forbids the command or reading fails. The
 * state field follows the session: connect sets AUTHORIZATION, a successful PASS sets TRANSACTION,
 * and QUIT drops to DISC. Calls must therefore go connect, USER, PASS, then the transaction
 * commands. The error field records whether the last reply began with "-", and callers check it
 * together with the returned text. GetMail uses STAT and UIDL to count messages whose ids aren't
 * yet stored in the account's POP3Mail list.
 */
using System;
using System.Text;
using System.Net.Sockets;
using System.IO;
using System.Windows.Forms;

namespace GARVAVIK
{
    public class POP3client
    {
        // Allowed POP3 states
        public enum connect_state
        {
            DISC = 0,
            AUTHORIZATION = 1,
            TRANSACTION = 2,
            UPDATE = 3
        };
        public string user;
        public string pwd;
        public string pop;
        /// <summary>
        /// Standard POP3 port; the full constructor replaces it with the parsed port.
        /// </summary>
        public int port = 110;
        //the account's name in the POP3 list (user@domain)
        public string fullName;
        public connect_state state = connect_state.DISC;
        
        private TcpClient Server;
        private NetworkStream NetStrm;
        private StreamReader RdStrm;

        /// <summary>
        /// Data and szData hold the last command's text and bytes and are overwritten by each
        /// issue_command.
        /// </summary>
        private string Data;
        private byte[] szData;
        private string CRLF = "\r\n";
        public int newEmail = 0;
        /// <summary>
        /// Set by was_pop_error after each reply is read; it keeps its last value through calls
        /// that read nothing, such as connect.
        /// </summary>
        public bool error;

        public POP3client()
        {
        }
        
        /// <summary>
        /// Connects, then sends USER and PASS, stopping at the first failure. A failed connection
        /// is only logged, while a rejected user or password is shown in an OMMessageBox. A
        /// non-numeric port makes int.Parse throw; the exception is logged and nothing after pop is
        /// set. On success the object is left in TRANSACTION.
        /// </summary>
        public POP3client(string pop_server, string pop_port, string user_name, string password, string full_name)
        {
            
            try 
            { 
                pop = pop_server;
                port = int.Parse(pop_port);
                user = user_name;
                pwd = password;
                fullName = full_name;
                if (connect().Contains("Error"))
                {
                    Program.SaveExceptionError("Connect to Server", "POP3 Client",Program.Language["CannotConnectToServer"] + " :" + pop);
                    
                    return;
                }
                if (USER().Contains("Error") || error)
                {
                    OMMessageBox frmBox = new OMMessageBox();
                    frmBox.Show(Program.Language["InvalidUser"], Program.Language["POP3Account"]+ " :" + user);

                    return;
                }
                if (PASS().Contains("Error") || error)
                {
                    OMMessageBox frmBox = new OMMessageBox();
                    frmBox.Show(Program.Language["InvalidPassword"], Program.Language["POP3Account"] + " :" + user);
                    return;
                }
            }
            catch(Exception ex)
            {
                Program.SaveExceptionError("POP3client","POP3client",ex.ToString());
            }
    
        }

        /// <summary>
        /// Replaces the server name, then connects to it on the current port.
        /// </summary>
        public string connect(string pop_server)
        {
            pop = pop_server;

            return connect();
        }
        /// <summary>
        /// The TcpClient constructor opens the connection. On success state becomes AUTHORIZATION
        /// and the greeting line is returned without an error check. Failures return text starting
        /// with "Error", which the constructor's Contains test detects.
        /// </summary>
        public string connect()             
        {
            try
            {
                
                Server = new TcpClient(pop, port);
                
                try
                {
                    NetStrm = Server.GetStream();
                    RdStrm = new StreamReader(Server.GetStream());
                    state = connect_state.AUTHORIZATION;

                    return RdStrm.ReadLine();
                }
                catch (InvalidOperationException e)
                {
                    return "Error: " + e.ToString();
                }
            }
            catch (Exception err)
            {
                return "Error" + err.Message;
            }

        }
        /// <summary>
        /// Closes the stream and reader and returns to DISC; when nothing is open it only reports
        /// "Not Connected.".
        /// </summary>
        private string disconnect() 
        {
            string returnString = "disconnected successfully.";

            if (state != connect_state.DISC)
            {
                NetStrm.Close();
                RdStrm.Close();
                state = connect_state.DISC;
            }
            else
            {
                returnString = "Not Connected.";
            }
            return returnString;
        }
        /// <summary>
        /// Commands are ASCII-encoded, so characters outside ASCII in a user name or password are
        /// sent as '?'.
        /// </summary>
        private void issue_command(string command)
        {
            Data = command + CRLF;
            szData = System.Text.Encoding.ASCII.GetBytes(Data.ToCharArray());
            NetStrm.Write(szData, 0, szData.Length);
        }
        /// <summary>
        /// Reads one reply line and updates error from it.
        /// </summary>
        private string read_single_line_response()
        {
            try
            {
                string response = RdStrm.ReadLine();
                was_pop_error(response);
                return response;
            }
            catch (InvalidOperationException e)
            {
                return "Error in read_single_line_response(): " + e.ToString();
            }
        }
        /// <summary>
        /// For a "+" status, collects every line, status line included, each followed by CRLF, up
        /// to the lone "." that ends a POP3 multi-line reply or the end of the stream. For a "-"
        /// status only that line is returned. Example: "+OK", "1 abc", "." gives "+OK\r\n1
        /// abc\r\n".
        /// </summary>
        private string read_multi_line_response()
        {
            string responseString = "";
            try
            {
                string response = RdStrm.ReadLine();
                was_pop_error(response);
                if (!error)
                {
                    while (response != null && response != ".")
                    {
                        responseString += response + CRLF;
                        response = RdStrm.ReadLine();
                    }
                }
                else
                {
                    responseString = response;
                }
                return responseString;
            }
            catch (InvalidOperationException e)
            {
                return "Error in read_multi_line_response(): " + e.ToString();
            }
        }
        /// <summary>
        /// POP3 replies begin with "+OK" or "-ERR", so a leading "-" marks a failure.
        /// </summary>
        private void was_pop_error(string response)
        {
            if (response.StartsWith("-"))
            {
                error = true;
            }
            else
            {
                error = false;
            }
        }
        /// <summary>
        /// Transaction commands send only in TRANSACTION and otherwise return a message without
        /// touching the connection. DELE, NOOP, RETR and RSET word theirs without "Error", while
        /// LIST, UIDL and STAT prefix "Error!".
        /// </summary>
        public string DELE(int msg_number)
        {
            string response;

            if (state == connect_state.TRANSACTION)
            {
                issue_command("DELE " + msg_number.ToString());
                response = read_single_line_response();
            }
            else
            {
                response = "Connection state not = TRANSACTION";
            }
            return response;
        }
        /// <summary>
        /// LIST and UIDL without a number read a multi-line reply, while LIST with a number reads a
        /// single line.
        /// </summary>
        public string LIST()
        {
            string response = "";

            if (state == connect_state.TRANSACTION)
            {
                issue_command("LIST");
                response = read_multi_line_response();
            }
            else
            {
                response = "Error! Connection state not = TRANSACTION";
            }
            return response;
        }
        public string UIDL()
        {
            string response = "";

            if (state == connect_state.TRANSACTION)
            {
                issue_command("UIDL");
                response = read_multi_line_response();
            }
            else
            {
                response = "Error! Connection state not = TRANSACTION";
            }
            return response;
        }
        public string LIST(int msg_number)
        {
            string response = "";

            if (state == connect_state.TRANSACTION)
            {
                issue_command("LIST " + msg_number.ToString());
                response = read_single_line_response();
            }
            else
            {
                response = "Error! Connection state not = TRANSACTION";
            }
            return response;
        }
        public string NOOP()
        {
            string response;

            if (state == connect_state.TRANSACTION)
            {
                issue_command("NOOP");
                response = read_single_line_response();
            }
            else
            {
                response = "Connection state not = TRANSACTION";
            }
            return response;
        }
        /// <summary>
        /// Only a reply without a leading "-" moves the session to TRANSACTION; a null pwd sends
        /// nothing.
        /// </summary>
        public string PASS()
        {
            string response;

            if (state == connect_state.AUTHORIZATION)
            {
                if (pwd != null)
                {
                    issue_command("PASS " + pwd);
                    response = read_single_line_response();
                    if (!error)
                    {
                        state = connect_state.TRANSACTION;
                    }
                }
                else
                {
                    response = "Error! No Password set.";
                }
            }
            else
            {
                response = "Error! Connection state not = AUTHORIZATION";
            }
            return response;
        }
        public string PASS(string password)
        {
            pwd = password;
            return PASS();
        }
        /// <summary>
        /// QUIT is sent from any connected state, and the connection is closed whatever the server
        /// replies. The reply and disconnect's text are joined by CRLF.
        /// </summary>
        public string QUIT()
        {

            string response;
            if (state == connect_state.DISC)
            {
                response = "Not Connected.";
            }
            else
            {
                issue_command("QUIT");
                response = read_single_line_response();
                response = response + CRLF + disconnect();
            }
            return response;
        }
        public string RETR(int msg)
        {

            string response = "";
            if (state == connect_state.TRANSACTION)
            {
                issue_command("RETR " + msg.ToString());
                response = read_multi_line_response();
            }
            else
            {
                response = "Connection state not = TRANSACTION";
            }
            return response;
        }
    
        public string RSET()
        {
            string response;

            if (state == connect_state.TRANSACTION)
            {
                issue_command("RSET");
                response = read_single_line_response();
            }
            else
            {
                response = "Connection state not = TRANSACTION";
            }
            return response;
        }
        public string STAT()
        {
            if (state == connect_state.TRANSACTION)
            {
                issue_command("STAT");
                return read_single_line_response();
            } else
            {
                return "Error! Connection state not = TRANSACTION";
            }
        }
        /// <summary>
        /// Sends the name but leaves the state in AUTHORIZATION; only PASS changes it.
        /// </summary>
        public string USER()
        {
            string response;
           
            if (state == connect_state.AUTHORIZATION)
            {
                if (user != null)
                {
                    issue_command("USER " + user);
                    response = read_single_line_response();
                }
                else
                {
                    response = "Error! No User specified.";
                }
            }
            else
            {
                response = "Error! Connection state not = AUTHORIZATION";
            }
            return response;
        }
        public string USER(string user_name)
        {
            user = user_name;
            return USER();
        }
        /// <summary>
        /// Resets newEmail, then, after a STAT check, lists unique ids with UIDL and adds each id
        /// not yet in the account's POP3Mail list, counting it. Splitting on '\r' and '\n'
        /// separately yields empty entries, hence the empty check, and index 0, the status line, is
        /// skipped. Example: "+OK\r\n1 abc\r\n2 def" with "abc" stored adds "def" and leaves
        /// newEmail at 1.
        /// </summary>
        public void GetMail()
        {
            try
            {
                newEmail = 0;
                string stat = STAT();
                if (stat.Contains("Error") || error)
                {
                    return;
                }      
                string[] str = this.UIDL().Trim().Split("\r\n".ToCharArray());
                if (str[0].Contains("Error") || error)
                {
                    return;
                }
                for (int i = 1; i < str.Length; i++)
                {
                    if (str[i] != "" && str[i] != null)
                    {
                        // Each UIDL line is "number id", so str1[1] is the id; fullName selects
                        // the account's stored list.
                        string[] str1 = str[i].Trim().Split(" ".ToCharArray());

                        if (!Program.configInfo.AccountPOP3[fullName].POP3Mail.Contains(str1[1]))
                        {
                            Program.configInfo.AccountPOP3[fullName].POP3Mail.Add(str1[1]);
                            newEmail++;
                        }
                    }
                }
            }
            catch(Exception ex)
            {
                Program.SaveExceptionError("GetMail", "POP3client", ex.ToString());
            }
        }
    }
}
