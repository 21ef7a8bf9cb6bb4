/*
 * Stores proxy server settings; SetProxSettings assigns user name, password, server URL and port
 * in one call and leaves Domain unchanged.
 */
namespace ctxCore.Models
{
    public class ctxProxy
    {
        public virtual string ServerURL { get; set; }
        public virtual string ServerPort { get; set; }
        public virtual string ProxyUserName { get; set; }
        public virtual string Password { get; set; }
        public virtual string Domain { get; set; }

        /// <summary>
        /// Each argument is stored exactly as given, with no trimming or checks.
        /// </summary>
        public virtual void SetProxSettings(string usrStr, string serverStr, string pwd, string prt)
        {
            this.ProxyUserName = usrStr;
            this.Password = pwd;
            this.ServerURL = serverStr;
            this.ServerPort = prt;

        }

              
    }

}
