/*
 * Adapts a DbDataReader to the ResultSet interface: Next advances one row, Get reads a column by
 * name and returns null for DBNull, and Close closes the reader. If Read or NextResult throws a
 * DbException, the reader is closed before the exception is rethrown.
 */
using System.Data.Common;

namespace Talbenor.DataAccess
{
    public class DbResultSet : ResultSet
    {

        protected DbDataReader reader;
        
        public DbResultSet(DbDataReader reader)
        {
            this.reader = reader;
        }
        
        public bool NextResult()
        {
            try
            {
                return reader.NextResult();
            }
            catch (DbException e)
            {
                Close();
                throw e;
            }
        }
        
        /// <summary>
        /// Returns the wrapped reader itself, so reading from it also moves this set's current row.
        /// </summary>
        public DbDataReader ExposeReader()
        {
            return reader;
        }

        public override void Close()
        {
            reader.Close();
        }

        public override bool Next()
        {
            try
            {
                return reader.Read();
            }
            catch (DbException e)
            {
                Close();
                throw e;
            }
        }
        
        public override object Get(string field)
        {
            // The reader's indexer is looked up twice, once for the DBNull test and once for the
            // value.
            if (reader[field] is System.DBNull)
                return null;
            else
                return reader[field];
        }

        public override bool HasRows
        {
            get
            {
                return reader.HasRows;
            }
        }
    }
}
