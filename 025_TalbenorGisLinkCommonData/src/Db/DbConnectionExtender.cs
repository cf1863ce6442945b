using System.Data;
using System.Data.Common;

namespace Talbenor.GisLink.Common.Data.Db
{
    /// <summary> Adds extension methods to the <see cref="DbConnection"/> class for Open and Close operations. </summary>
    public static class DbConnectionExtender
    {
        /// <summary> Close the connection if it's open. </summary>
        /// <param name="connection"> The <see cref="DbConnection"/> to close if open. </param>
        public static void CloseIfOpen(this DbConnection connection)
        {
            // Only the Open state closes and disposes the connection, so Connecting, Broken or
            // Closed connections are left untouched.
            if (connection.State == ConnectionState.Open)
            {
                connection.Close();
                // Disposing makes the connection object unusable afterwards, so a command cannot
                // be executed again on it.
                connection.Dispose();
            }
        }

        /// <summary> Open the connection if it's closed. </summary>
        /// <param name="connection"> The <see cref="DbConnection"/> to open, if closed. </param>
        public static void OpenIfNotOpen(this DbConnection connection)
        {
            // A Broken connection is not Open, so this calls Open on it as well.
            if (connection.State != ConnectionState.Open)
                connection.Open();
        }
    }
}
