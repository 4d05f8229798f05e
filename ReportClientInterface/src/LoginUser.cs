/*
 * Keeps one shared login record (user number and name, Qgbh, and the Qgmc and WhereExp query
 * strings) that callers reach through getInstance. getInstance creates the instance lazily the
 * first time it is called.
 */
namespace ReportClientInterface
{
    public class LoginUser
    {
        private static LoginUser m_instance = null;
        private static object syncObject = new object();
        public string userNo;
        public string userName;

        public string Qgbh;
        
        //查询条件
        public string Qgmc = "";

        public LoginUser()
        {
        }
        /// <summary>
        /// 返回登陆用户单态实例
        /// </summary>
        /// <returns></returns>
        public static LoginUser getInstance()
        {
            // The lock covers both the null check and the creation, so two threads calling at once
            // cannot each create an instance.
            lock (syncObject)
            {
                if (m_instance == null)
                {
                    m_instance = new LoginUser();
                }
                return m_instance;
            }
        }
        public string WhereExp = "";
    }
}
